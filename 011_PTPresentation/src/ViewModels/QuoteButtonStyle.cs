using System;
using System.Windows;

namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Colours and fonts of the quote buttons, and how a price change flashes on them.
    /// </summary>
    public class QuoteButtonStyle : ColorFontStyle<QuoteButtonColorProperties, QuoteButtonFontProperties>
    {
        private static readonly QuoteButtonStyle instance = new QuoteButtonStyle();

        private FlashModes flashMode;

        private Duration flashDuration;

        private QuoteButtonStyle()
        {
        }

        public enum FlashModes
        {
            Off,
            AnimateBackground,
            AnimateForeground
        }

        public static QuoteButtonStyle Instance
        {
            get { return instance; }
        }

        public FlashModes FlashMode
        {
            get { return this.flashMode; }
            set
            {
                this.flashMode = value;
                this.OnPropertyChanged("FlashMode");
            }
        }

        public Duration FlashDuration
        {
            get { return this.flashDuration; }
        }

        public void SetFlashDuration(uint milliseconds)
        {
            this.flashDuration = new Duration(TimeSpan.FromMilliseconds(milliseconds));
            this.OnPropertyChanged("FlashDuration");
        }
    }
}
