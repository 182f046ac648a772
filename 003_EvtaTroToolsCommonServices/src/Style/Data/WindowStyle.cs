/*
 * Holds the fonts and colours for windows, text boxes, buttons and scroll bars as XML-serializable
 * settings. It also exposes them through two read-only views, IWindowStyle and IScrollBarStyle.
 * The public XmlFont and XmlColor properties are the stored form; the interface members only
 * return them, sometimes under different names. Initialize fills only null settings, so loaded
 * values are kept. Reset calls Initialize and then replaces every public setting. Both methods
 * hold the same default values in two separate lists.
 */
namespace EvtaTro.Tools.Common.Services.Style.Data
{
    using System.Drawing;
    using System.Xml.Serialization;

    using EvtaTro.Tools.Common.Services.Style.Forms;
    using EvtaTro.Tools.Common.Services.Style.Controls;

    public class WindowStyle : IStyle, IWindowStyle, IScrollBarStyle
    {
        public XmlFont font { get; set; }
        public XmlFont textBoxFont { get; set; }
        public XmlColor backColor { get; set; }
        public XmlColor buttonBackColor { get; set; }
        public XmlColor controlBorderColor { get; set; }
        public XmlColor textBoxBackColor { get; set; }
        public XmlColor textBoxReadOnlyBackColor { get; set; }
        public XmlColor dropDownHighlightColor { get; set; }

        /// <summary>
        /// The scroll bar settings are stored with a scrollBar prefix and exposed through
        /// IScrollBarStyle without it; for example, scrollBarThumbColor is read as thumbColor.
        /// </summary>
        public XmlColor scrollBarBackColor { get; set; }
        
        public XmlColor scrollBarBorderColor { get; set; }
        public XmlColor scrollBarDisabledBorderColor { get; set; }

        public XmlColor scrollBarThumbColor { get; set; }
        public XmlColor scrollBarThumbHoverColor { get; set; }
        public XmlColor scrollBarThumbPressedColor { get; set; }

        public XmlColor scrollBarArrowColor { get; set; }
        public XmlColor scrollBarArrowHoverColor { get; set; }
        public XmlColor scrollBarArrowPressedColor { get; set; }
        public XmlColor scrollBarArrowDisabledColor { get; set; }
        public XmlColor scrollBarArrowBackColor { get; set; }
        public XmlColor scrollBarArrowHoverBackColor { get; set; }
        public XmlColor scrollBarArrowPressedBackColor { get; set; }

        private bool minimizeBox { get; set; }
        private bool maximizeBox { get; set; }
        private bool useLookAndFeel { get; set; }
        private bool toolBorder { get; set; }
        
        /// <summary>
        /// This element name matches the window property of Styles.
        /// </summary>
        public string XmlElement
        {
            get { return "window"; }
        }
        
        /// <summary>
        /// Explicit implementations are reachable only through an IWindowStyle reference. They
        /// return the stored objects typed as their interfaces, so a setting that is still null
        /// comes back as null.
        /// </summary>
        IXmlFont IWindowStyle.font
        {
            get { return font; }
        }

        IXmlFont IWindowStyle.textBoxFont
        {
            get { return textBoxFont; }
        }

        IXmlColor IWindowStyle.textBoxReadOnlyBackColor
        {
            get { return textBoxReadOnlyBackColor; }
        }

        IXmlColor IWindowStyle.windowBackColor
        {
            // The interface's windowBackColor is backed by the class's own backColor setting.
            get { return backColor; }
        }

        IXmlColor IWindowStyle.buttonBackColor
        {
            get { return buttonBackColor; }
        }

        IXmlColor IWindowStyle.dropDownHighlightColor
        {
            get { return dropDownHighlightColor; }
        }

        IXmlColor IWindowStyle.controlBorderColor
        {
            get { return controlBorderColor; }
        }

        // ScrollBar

        IXmlColor IScrollBarStyle.backColor
        {
            // This member must be explicit so that IScrollBarStyle.backColor can return the scroll
            // bar background, while the public backColor stays the window background.
            get { return scrollBarBackColor; }
        }
        
        /// <summary>
        /// The remaining scroll bar members are public, so they are visible on WindowStyle itself
        /// as well. Each one returns its prefixed stored setting.
        /// </summary>
        public IXmlColor thumbColor
        {
            get { return scrollBarThumbColor; }
        }

        public IXmlColor thumbHoverColor
        {
            get { return scrollBarThumbHoverColor; }
        }

        public IXmlColor thumbPressedColor
        {
            get { return scrollBarThumbPressedColor; }
        }

        public IXmlColor arrowBackColor
        {
            get { return scrollBarArrowBackColor; }
        }

        public IXmlColor arrowHoverBackColor
        {
            get { return scrollBarArrowHoverBackColor; }
        }

        public IXmlColor arrowPressedBackColor
        {
            get { return scrollBarArrowPressedBackColor; }
        }

        public IXmlColor disabledBorderColor
        {
            get { return scrollBarDisabledBorderColor; }
        }

        public IXmlColor arrowColor
        {
            get { return scrollBarArrowColor; }
        }

        public IXmlColor arrowHoverColor
        {
            get { return scrollBarArrowHoverColor; }
        }

        public IXmlColor arrowPressedColor
        {
            get { return scrollBarArrowPressedColor; }
        }

        public IXmlColor arrowDisabledColor
        {
            get { return scrollBarArrowDisabledColor; }
        }
        
        public void Initialize()
        {
            // The two-argument XmlFont constructor passes Color.Empty down its chain, which leaves
            // foreColor null and sets GraphicsUnit.World. That is why the next line fills the fore
            // colour separately.
            font = font ?? new XmlFont("Microsoft Sans Serif", 8.25f);
            font.foreColor = font.foreColor ?? new XmlColor(SystemColors.ControlText);

            // This constructor also passes Color.Empty, so the next line gives the text box font a
            // black fore colour when none was loaded. Unlike the main font, it uses
            // GraphicsUnit.Point.
            textBoxFont = textBoxFont ?? new XmlFont("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point);
            textBoxFont.foreColor = textBoxFont.foreColor ?? new XmlColor(Color.Black);

            backColor = backColor ?? new XmlColor(SystemColors.Control);
            textBoxBackColor = textBoxBackColor ?? new XmlColor(Color.White);
            textBoxReadOnlyBackColor = textBoxReadOnlyBackColor ?? new XmlColor(Color.White);
            buttonBackColor = buttonBackColor ?? new XmlColor(SystemColors.Control);
            controlBorderColor = controlBorderColor ?? new XmlColor(Color.Empty);
            dropDownHighlightColor = dropDownHighlightColor ?? new XmlColor(255, 253, 248, 225);
            
            // ScrollBarLayout
            scrollBarBackColor = scrollBarBackColor ?? new XmlColor(SystemColors.Control);
            
            scrollBarBorderColor = scrollBarBorderColor ?? new XmlColor(SystemColors.Control);
            scrollBarDisabledBorderColor = scrollBarDisabledBorderColor ?? new XmlColor(SystemColors.Control);

            scrollBarThumbColor = scrollBarThumbColor ?? new XmlColor(255, 205, 205, 205);
            scrollBarThumbHoverColor = scrollBarThumbHoverColor ?? new XmlColor(255, 166, 166, 166);
            scrollBarThumbPressedColor = scrollBarThumbPressedColor ?? new XmlColor(255, 96, 96, 96);

            scrollBarArrowColor = scrollBarArrowColor ?? new XmlColor(255, 96, 96, 96);
            scrollBarArrowHoverColor = scrollBarArrowHoverColor ?? new XmlColor(Color.Black);
            scrollBarArrowPressedColor = scrollBarArrowPressedColor ?? new XmlColor(255, 241, 241, 241);
            scrollBarArrowDisabledColor = scrollBarArrowDisabledColor ?? new XmlColor(255, 191, 191, 191);
            scrollBarArrowBackColor = scrollBarArrowBackColor ?? new XmlColor(SystemColors.Control);
            scrollBarArrowHoverBackColor = scrollBarArrowHoverBackColor ?? new XmlColor(255, 218, 218, 218);
            scrollBarArrowPressedBackColor = scrollBarArrowPressedBackColor ?? new XmlColor(255, 96, 96, 96);
        }
        
        public void Reset()
        {
            // Every setting Initialize could fill is assigned again below, so its effect is
            // overwritten here.
            Initialize();

            // The three-argument constructor takes the fore colour directly and still chains to
            // GraphicsUnit.World, matching the font Initialize builds.
            this.font = new XmlFont("Microsoft Sans Serif", 8.25f, SystemColors.ControlText);
            this.textBoxFont = new XmlFont("Microsoft Sans Serif", 8.25f, FontStyle.Regular, GraphicsUnit.Point, Color.Black);
            this.backColor = new XmlColor(SystemColors.Control);
            this.textBoxBackColor = new XmlColor(Color.White);
            this.textBoxReadOnlyBackColor = new XmlColor(Color.White);
            this.buttonBackColor = new XmlColor(SystemColors.Control);
            this.controlBorderColor = new XmlColor(Color.Empty);
            this.dropDownHighlightColor = new XmlColor(255, 253, 248, 225);
            
            // ScrollBarLayout
            this.scrollBarBackColor = new XmlColor(SystemColors.Control);
            this.scrollBarBorderColor = new XmlColor(SystemColors.Control);
            this.scrollBarDisabledBorderColor = new XmlColor(SystemColors.Control);
            this.scrollBarThumbColor = new XmlColor(255, 205, 205, 205);
            this.scrollBarThumbHoverColor = new XmlColor(255, 166, 166, 166);
            this.scrollBarThumbPressedColor = new XmlColor(255, 96, 96, 96);
            this.scrollBarArrowColor = new XmlColor(255, 96, 96, 96);
            this.scrollBarArrowHoverColor = new XmlColor(Color.Black);
            this.scrollBarArrowPressedColor = new XmlColor(255, 241, 241, 241);
            this.scrollBarArrowDisabledColor = new XmlColor(255, 191, 191, 191);
            this.scrollBarArrowBackColor = new XmlColor(SystemColors.Control);
            this.scrollBarArrowHoverBackColor = new XmlColor(255, 218, 218, 218);
            this.scrollBarArrowPressedBackColor = new XmlColor(255, 96, 96, 96);
        }
    }
}
