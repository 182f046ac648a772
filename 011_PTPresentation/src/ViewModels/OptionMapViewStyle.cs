using System.Windows;
using System.Windows.Media;

namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Colours and text font of the option map. The map has no font keys of its own.
    /// </summary>
    public class OptionMapViewStyle : ColorStyle<OptionMapViewColorProperties>
    {
        private static readonly OptionMapViewStyle instance = new OptionMapViewStyle();

        private FontFamily textBlockFontFamily = DefaultFontFamily;

        private FontWeight textBlockFontWeight = FontWeights.Normal;

        private OptionMapViewStyle()
        {
        }

        public static OptionMapViewStyle Instance
        {
            get { return instance; }
        }

        public FontFamily TextBlockFontFamily
        {
            get { return this.textBlockFontFamily; }
            set
            {
                this.textBlockFontFamily = value;
                this.OnPropertyChanged("TextBlockFontFamily");
            }
        }

        public FontWeight TextBlockFontWeight
        {
            get { return this.textBlockFontWeight; }
            set
            {
                this.textBlockFontWeight = value;
                this.OnPropertyChanged("TextBlockFontWeight");
            }
        }
    }
}
