using System.Drawing;

namespace EvtaTro.Tools.Common.Services.Style.Data
{
    /// <summary>
    /// One style section of the workspace XML; XmlElement names the element under PTWorkspace/styles.
    /// </summary>
    public interface IStyle
    {
        string XmlElement { get; }
        void Initialize();
        void Reset();
    }

    public interface IXmlColor
    {
        Color ToColor();
    }

    public interface IXmlFont
    {
        IXmlColor foreColor { get; }
        Font ToFont();
    }

    public interface IScrollBarStyle
    {
        IXmlColor backColor { get; }
        IXmlColor disabledBorderColor { get; }
        IXmlColor thumbColor { get; }
        IXmlColor thumbHoverColor { get; }
        IXmlColor thumbPressedColor { get; }
        IXmlColor arrowColor { get; }
        IXmlColor arrowHoverColor { get; }
        IXmlColor arrowPressedColor { get; }
        IXmlColor arrowDisabledColor { get; }
        IXmlColor arrowBackColor { get; }
        IXmlColor arrowHoverBackColor { get; }
        IXmlColor arrowPressedBackColor { get; }
    }

    public interface IWindowStyle : IScrollBarStyle
    {
        IXmlFont font { get; }
        IXmlFont textBoxFont { get; }
        IXmlColor windowBackColor { get; }
        IXmlColor buttonBackColor { get; }
        IXmlColor controlBorderColor { get; }
        IXmlColor dropDownHighlightColor { get; }
        IXmlColor textBoxReadOnlyBackColor { get; }
    }

    public interface IContextMenuStyle
    {
        IXmlFont itemFont { get; }
        IXmlColor borderColor { get; }
        IXmlColor itemBackColor { get; }
        IXmlColor itemSelectedForeColor { get; }
        IXmlColor itemSelectedBackColor { get; }
        IXmlColor itemCheckBackColor { get; }
        IXmlColor itemCheckSelectedBackColor { get; }
        IXmlColor itemCheckPressedBackColor { get; }
        IXmlColor itemButtonSelectedBorder { get; }
        PTContextMenuColorTable contextMenuColorTable { get; }
    }

    /// <summary>
    /// The fill gradient of a themed item; names and values match the workspace XML.
    /// </summary>
    public enum GradientStyles
    {
        Solid,
        Linear,
        Radial,
        Glass,
        OfficeGlass,
        OfficeGlassRect,
        Gel,
        Vista
    }
}

namespace EvtaTro.Tools.Common.Services.Style.Forms { }

namespace EvtaTro.Tools.Common.Services.Style.Controls { }
