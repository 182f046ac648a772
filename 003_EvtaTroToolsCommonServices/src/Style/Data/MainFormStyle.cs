/*
 * Holds the fonts and colors for the main form's menu bar and context menus, and adapts the
 * context-menu values to a WinForms ProfessionalColorTable. Initialize gives each null property a
 * default, and Reset reapplies every default. The explicit IContextMenuStyle members map the
 * interface's short names onto the contextMenu* properties. PTContextMenuColorTable reads those
 * properties through the interface on every get, so it reflects whatever colors the style holds at
 * that moment.
 */
using System.Drawing;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace EvtaTro.Tools.Common.Services.Style.Data
{
    public class MainFormStyle : IStyle, IContextMenuStyle
    {
        /// <summary>
        /// PTContextMenuColorTable never reads these menu bar values.
        /// </summary>
        public XmlFont menuFont { get; set; }
        public XmlColor menuBackColor { get; set; }
        public XmlFont menuItemFont { get; set; }
        public XmlColor menuItemBackColor { get; set; }

        /// <summary>
        /// PTContextMenuColorTable reads these through the explicit interface members below.
        /// contextMenuItemFont and contextMenuItemSelectedForeColor are exposed but have no
        /// matching color table override.
        /// </summary>
        public XmlColor contextMenuBorderColor { get; set; }
        public XmlFont contextMenuItemFont { get; set; }
        public XmlColor contextMenuItemBackColor { get; set; }
        public XmlColor contextMenuItemSelectedForeColor { get; set; }
        public XmlColor contextMenuItemSelectedBackColor { get; set; }
        public XmlColor contextMenuItemCheckBackColor { get; set; }
        public XmlColor contextMenuItemCheckSelectedBackColor { get; set; }
        public XmlColor contextMenuItemCheckPressedBackColor { get; set; }
        public XmlColor contextMenuItemButtonSelectedBorder { get; set; }

        /// <summary>
        /// Built on first access and then reused. It holds a reference to this object rather than
        /// the colors themselves, so later property changes, including Reset, show through without
        /// rebuilding it.
        /// </summary>
        private PTContextMenuColorTable m_contextMenuColorTable;
        /// <summary>
        /// Excluded from XML serialization because it is derived from this object rather than
        /// stored as data.
        /// </summary>
        [XmlIgnore]
        public PTContextMenuColorTable contextMenuColorTable
        {
            get
            {
                if (m_contextMenuColorTable == null)
                {
                    m_contextMenuColorTable = new PTContextMenuColorTable(this);
                }

                return m_contextMenuColorTable;
            }
        }

        /// <summary>
        /// StyleService uses this name to find this section under PTWorkspace/styles when loading
        /// and saving.
        /// </summary>
        public string XmlElement { get { return "mainForm"; } }

        /// <summary>
        /// Each explicit member returns the matching contextMenu* property. That property is
        /// non-null only after Initialize or Reset has run.
        /// </summary>
        IXmlFont IContextMenuStyle.itemFont
        {
            get { return contextMenuItemFont; }
        }

        IXmlColor IContextMenuStyle.borderColor
        {
            get { return contextMenuBorderColor; }
        }

        IXmlColor IContextMenuStyle.itemCheckSelectedBackColor
        {
            get { return contextMenuItemCheckSelectedBackColor; }
        }

        IXmlColor IContextMenuStyle.itemCheckBackColor
        {
            get { return contextMenuItemCheckBackColor; }
        }

        IXmlColor IContextMenuStyle.itemCheckPressedBackColor
        {
            get { return contextMenuItemCheckPressedBackColor; }
        }

        IXmlColor IContextMenuStyle.itemButtonSelectedBorder
        {
            get { return contextMenuItemButtonSelectedBorder; }
        }

        IXmlColor IContextMenuStyle.itemBackColor
        {
            get { return contextMenuItemBackColor; }
        }

        IXmlColor IContextMenuStyle.itemSelectedForeColor
        {
            get { return contextMenuItemSelectedForeColor; }
        }

        IXmlColor IContextMenuStyle.itemSelectedBackColor
        {
            get { return contextMenuItemSelectedBackColor; }
        }

        PTContextMenuColorTable IContextMenuStyle.contextMenuColorTable
        {
            get { return contextMenuColorTable; }
        }

        #region Interface IStyle methods

        /// <summary>
        /// Initialize to be called after xml document is loaded or built. It is this method's responsibility
        /// to make sure that no data elements are NULL.  If XML data is missing, this must have default
        /// values for any null element.  Null elements are created iff this method is used to set default
        /// values for them.
        /// </summary>
        public void Initialize()
        {
            // The font is created first and its foreColor is filled separately. A font loaded from
            // XML without a color still gets one, and a color given in the XML is kept.
            menuFont = menuFont ?? new XmlFont("Segoe UI", 9f);
            menuFont.foreColor = menuFont.foreColor ?? new XmlColor(SystemColors.ControlText);
            menuBackColor = menuBackColor ?? new XmlColor(Color.Transparent);
            menuItemFont = menuItemFont ?? new XmlFont("Segoe UI", 9f);
            menuItemFont.foreColor = menuItemFont.foreColor ?? new XmlColor(SystemColors.ControlText);
            menuItemBackColor = menuItemBackColor ?? new XmlColor(Color.Transparent);

            // These defaults are read from SystemColors at the moment Initialize runs.
            contextMenuBorderColor = contextMenuBorderColor ?? new XmlColor(SystemColors.Control);
            contextMenuItemFont = contextMenuItemFont ?? new XmlFont("Segoe UI", 9f);
            contextMenuItemFont.foreColor = contextMenuItemFont.foreColor ?? new XmlColor(SystemColors.ControlText);
            contextMenuItemBackColor = contextMenuItemBackColor ?? new XmlColor(SystemColors.Control);
            contextMenuItemSelectedForeColor = contextMenuItemSelectedForeColor ?? new XmlColor(Color.Black);
            contextMenuItemSelectedBackColor = contextMenuItemSelectedBackColor ?? new XmlColor(255, 253, 248, 225);
            contextMenuItemCheckBackColor = contextMenuItemCheckBackColor ?? new XmlColor(255, 181, 215, 243);
            contextMenuItemCheckSelectedBackColor = contextMenuItemCheckSelectedBackColor ?? new XmlColor(255, 128, 188, 235);
            contextMenuItemCheckPressedBackColor = contextMenuItemCheckPressedBackColor ?? new XmlColor(255, 128, 188, 235);
            contextMenuItemButtonSelectedBorder = contextMenuItemButtonSelectedBorder ?? new XmlColor(255, 253, 248, 225);
        }


        /// <summary>
        /// Called when the data is missing or corrupt.  This will force the object into a
        /// sensible default state with defaults for each data element
        /// </summary>
        public void Reset()
        {
            // Unlike Initialize, the assignments below replace every property whether or not it
            // was set, so values loaded from XML do not survive.
            Initialize();

            // This XmlFont overload takes the fore color directly. The result matches Initialize's
            // two-step font-then-color default.
            menuFont = new XmlFont("Segoe UI", 9f, SystemColors.ControlText);
            menuBackColor = new XmlColor(Color.Transparent);
            menuItemFont = new XmlFont("Segoe UI", 9f, SystemColors.ControlText);
            menuItemBackColor = new XmlColor(Color.Transparent);

            contextMenuBorderColor = new XmlColor(SystemColors.Control);
            contextMenuItemFont = new XmlFont("Segoe UI", 9f, SystemColors.ControlText);
            contextMenuItemBackColor = new XmlColor(SystemColors.Control);
            contextMenuItemSelectedForeColor = new XmlColor(Color.Black);
            contextMenuItemSelectedBackColor = new XmlColor(255, 253, 248, 225);
            contextMenuItemCheckBackColor = new XmlColor(255, 181, 215, 243);
            contextMenuItemCheckSelectedBackColor = new XmlColor(255, 128, 188, 235);
            contextMenuItemCheckPressedBackColor = new XmlColor(255, 128, 188, 235);
            contextMenuItemButtonSelectedBorder = new XmlColor(255, 253, 248, 225);
        }

        #endregion
    }

    /// <summary>
    /// Supplies the menu renderer with colors taken from an IContextMenuStyle. Each override
    /// converts the style's current value with ToColor on every call. Any color not overridden
    /// keeps ProfessionalColorTable's own value.
    /// </summary>
    public class PTContextMenuColorTable : ProfessionalColorTable
    {
        /// <summary>
        /// Every override dereferences this and its properties, so the style must be non-null and
        /// initialized before the renderer asks for colors.
        /// </summary>
        private IContextMenuStyle m_style;

        public PTContextMenuColorTable(IContextMenuStyle style)
        {
            m_style = style;
        }

        public override Color MenuBorder
        {
            get { return m_style.borderColor.ToColor(); }
        }

        public override Color MenuItemBorder
        {
            // Uses the item background color, so the item border matches the item background.
            get { return m_style.itemBackColor.ToColor(); }
        }

        public override Color MenuItemSelected
        {
            get { return m_style.itemSelectedBackColor.ToColor(); }
        }

        public override Color CheckSelectedBackground
        {
            get { return m_style.itemCheckSelectedBackColor.ToColor(); }
        }

        public override Color CheckBackground
        {
            get { return m_style.itemCheckBackColor.ToColor(); }
        }

        public override Color CheckPressedBackground
        {
            get { return m_style.itemCheckPressedBackColor.ToColor(); }
        }

        public override Color ButtonSelectedBorder
        {
            get { return m_style.itemButtonSelectedBorder.ToColor(); }
        }

        /// <summary>
        /// The drop-down background and all three image-margin gradient stops also use
        /// itemBackColor, so the margin is drawn as one flat color matching the items.
        /// </summary>
        public override System.Drawing.Color ToolStripDropDownBackground
        {
            get { return m_style.itemBackColor.ToColor(); }
        }

        public override System.Drawing.Color ImageMarginGradientBegin
        {
            get { return m_style.itemBackColor.ToColor(); }
        }

        public override System.Drawing.Color ImageMarginGradientMiddle
        {
            get { return m_style.itemBackColor.ToColor(); }
        }

        public override System.Drawing.Color ImageMarginGradientEnd
        {
            get { return m_style.itemBackColor.ToColor(); }
        }
    }
}
