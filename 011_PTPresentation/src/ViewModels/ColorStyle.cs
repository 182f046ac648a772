using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Media;

namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Base of the style singletons that the program fills from the workspace styles: a colour for
    /// each key of TColor. A key not set yet gives white. Each change raises PropertyChanged with
    /// the key's name.
    /// </summary>
    public abstract class ColorStyle<TColor> : INotifyPropertyChanged
        where TColor : struct, Enum
    {
        /// <summary>The font family of a style's text until the workspace sets one.</summary>
        protected static readonly FontFamily DefaultFontFamily = new FontFamily("Microsoft Sans Serif");

        private readonly Dictionary<TColor, Color> colors = new Dictionary<TColor, Color>();

        public event PropertyChangedEventHandler PropertyChanged;

        public Color GetColor(TColor property)
        {
            Color color;
            return this.colors.TryGetValue(property, out color) ? color : Colors.White;
        }

        public void SetPropertyColor(TColor property, Color color)
        {
            this.colors[property] = color;
            this.OnPropertyChanged(property.ToString());
        }

        protected void OnPropertyChanged(string name)
        {
            PropertyChangedEventHandler handler = this.PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }
    }

    /// <summary>
    /// A colour style that also holds a family and colour for each key of TFont. A font key not set
    /// yet gives Microsoft Sans Serif in black.
    /// </summary>
    public abstract class ColorFontStyle<TColor, TFont> : ColorStyle<TColor>
        where TColor : struct, Enum
        where TFont : struct, Enum
    {
        private readonly Dictionary<TFont, FontFamily> fontFamilies = new Dictionary<TFont, FontFamily>();

        private readonly Dictionary<TFont, Color> fontColors = new Dictionary<TFont, Color>();

        public FontFamily GetFontFamily(TFont property)
        {
            FontFamily fontFamily;
            return this.fontFamilies.TryGetValue(property, out fontFamily) ? fontFamily : DefaultFontFamily;
        }

        public Color GetFontColor(TFont property)
        {
            Color color;
            return this.fontColors.TryGetValue(property, out color) ? color : Colors.Black;
        }

        public void SetPropertyFont(TFont property, FontFamily fontFamily, Color color)
        {
            this.fontFamilies[property] = fontFamily;
            this.fontColors[property] = color;
            this.OnPropertyChanged(property.ToString());
        }
    }
}
