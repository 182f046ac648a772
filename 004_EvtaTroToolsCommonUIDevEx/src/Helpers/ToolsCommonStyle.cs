using System.Drawing;
using System.Xml.Serialization;
using DevExpress.LookAndFeel;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers
{
    /// <summary>
    /// Domain model that represents tools common style xml elements.
    /// </summary>
    [XmlRoot("tools.common.devex")]
    public class ToolsCommonStyle : IStyle
    {
        #region Properties

        /// <summary>
        /// Gets or sets a value indicating whether or not to apply a default look and feel to all styled controls.
        /// </summary>
        public bool useDefaultLookAndFeel { get; set; }

        /// <summary>
        /// Gets or sets the look and feel style to apply.
        /// </summary>
        public LookAndFeelStyle lookAndFeelStyle { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether or not a common style should apply all styles.
        /// </summary>
        public bool applyStyles { get; set; }

        /// <summary>
        /// Gets or sets the color of a disabled control's background.
        /// Use SystemColor.Transparent to have the colors match the parent background color.
        /// Use any other color for a hardcoded disabled control background color.
        /// </summary>
        public XmlColor defaultDisabledColor { get; set; }

        /// <see cref="IStyle.XmlElement" />
        public string XmlElement
        {
            // Must match the XmlRoot name above so the element is found during serialisation.
            get
            {
                return "tools.common.devex";
            }
        }
        #endregion

        #region Public methods

        /// <summary>
        /// Initializes an instance of <see cref="ToolsCommonStyle"/>.
        /// </summary>
        public void Initialize()
        {
            // Keeps an existing colour and only fills in transparent when the XML gave none, so
            // the disabled colour is never null after initialisation.
            defaultDisabledColor = defaultDisabledColor ?? new XmlColor(Color.Transparent);
        }

        /// <summary>
        /// Resets a <see cref="ToolsCommonStyle" /> instance.
        /// </summary>
        public void Reset()
        {
            // Initialize runs first, but the disabled colour is then replaced unconditionally, so
            // Reset always ends with transparent.
            Initialize();
            // Defaults: styles on, no default look and feel, the 3D look-and-feel style.
            applyStyles = true;
            useDefaultLookAndFeel = false;
            lookAndFeelStyle = LookAndFeelStyle.Style3D;
            defaultDisabledColor = new XmlColor(Color.Transparent);
        }

        #endregion
    }
}
