using System.Windows.Media;

namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Window colours and the text box font of the WPF views.
    /// </summary>
    public class WindowStyle : ColorFontStyle<WindowColorProperties, WindowTextBoxFontProperties>
    {
        private static readonly WindowStyle instance = new WindowStyle();

        private WindowStyle()
        {
        }

        public static WindowStyle Instance
        {
            get { return instance; }
        }

        public Color TextBoxBackColor
        {
            get { return this.GetColor(WindowColorProperties.TextBoxBackColor); }
        }

        public Color TextBoxReadOnlyBackColor
        {
            get { return this.GetColor(WindowColorProperties.TextBoxReadOnlyBackColor); }
        }

        public FontFamily TextBoxFontFamily
        {
            get { return this.GetFontFamily(WindowTextBoxFontProperties.TextBoxFont); }
        }

        public Color TextBoxFontColor
        {
            get { return this.GetFontColor(WindowTextBoxFontProperties.TextBoxFont); }
        }
    }
}
