/*
 * Holds one shared set of colors, font families and an icon path that the option quote views can
 * bind to, and tells bound views when any of them changes. Every value lives in a static field
 * that starts at a built-in default, and callers reach it through the single instance exposed by
 * Instance. Each property setter writes its field and then raises PropertyChanged with the
 * property's name. SetPropertyColor and SetPropertyFont let callers pick a target by enum value
 * instead of by property, and they route through the same setters, so bound views see those
 * changes too.
 */
using System.ComponentModel;
using System.Windows.Media;
using PTModels.Model;
using PTModels.Interface;
using System.Windows;
using System.Windows.Threading;
using PTStrings;

// Telerik Imports
using Telerik.Windows.Controls;

namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Implements INotifyPropertyChanged so that WPF bindings to Instance refresh when a setter
    /// runs; a binding only updates if the name raised matches the bound property's name exactly.
    /// </summary>
    public class OptionQuoteStyle : INotifyPropertyChanged
    {
        #region construction / initialization

        /// <summary>
        /// Private, so no code outside the class can create a second style object; the only
        /// instance is the one created for the static field behind Instance.
        /// </summary>
        private OptionQuoteStyle()
        {
        }

        #endregion construction / initialization


        #region Instance Methods

        /// <summary>
        /// Maps an OptionQuoteViewColorProperties value to one Color property and assigns it
        /// through that property's setter, so a PropertyChanged event follows the write. For
        /// example, passing GridBorderColor with Colors.Red stores Red in gridBorderColor and
        /// raises "GridBorderColor".
        /// </summary>
        public void SetPropertyColor(OptionQuoteViewColorProperties property, Color color)
        {
            // The switch covers seventeen enum values; font colors are set through
            // SetPropertyFont, and RepeatButtonIconFilePath is set only through its own property.
            switch (property)
            {
                case OptionQuoteViewColorProperties.AboveTheMoneyBackgroundColor:
                    this.AboveTheMoneyBackgroundColor = color;
                    break;

                case OptionQuoteViewColorProperties.BelowTheMoneyBackgroundColor:
                    this.BelowTheMoneyBackgroundColor = color;
                    break;

                case OptionQuoteViewColorProperties.InvalidBidAskForegroundColor:
                    this.InvalidBidAskForegroundColor = color;
                    break;

                case OptionQuoteViewColorProperties.OptionBackgroundColor:
                    this.OptionBackgroundColor = color;
                    break;

                case OptionQuoteViewColorProperties.RepeatButtonPressedTopGradientColor:
                    this.RepeatButtonPressedTopGradientColor = color;
                    break;

                case OptionQuoteViewColorProperties.RepeatButtonPressedBottomGradientColor:
                    this.RepeatButtonPressedBottomGradientColor = color;
                    break;

                case OptionQuoteViewColorProperties.RepeatButtonHoverTopGradientColor:
                    this.RepeatButtonHoverTopGradientColor = color;
                    break;

                case OptionQuoteViewColorProperties.RepeatButtonHoverBottomGradientColor:
                    this.RepeatButtonHoverBottomGradientColor = color;
                    break;

                case OptionQuoteViewColorProperties.RepeatButtonPressedBorderColor:
                    this.RepeatButtonPressedBorderColor = color;
                    break;

                case OptionQuoteViewColorProperties.RepeatButtonHoverBorderColor:
                    this.RepeatButtonHoverBorderColor = color;
                    break;

                case OptionQuoteViewColorProperties.BidAskHyperlinkHoverColor:
                    this.BidAskHyperlinkHoverColor = color;
                    break;

                case OptionQuoteViewColorProperties.GridBorderColor:
                    this.GridBorderColor = color;
                    break;

                case OptionQuoteViewColorProperties.CashQuoteItemBackground:
                    this.CashQuoteItemBackground = color;
                    break;

                case OptionQuoteViewColorProperties.QuoteHeaderBackground:
                    this.QuoteHeaderBackground = color;
                    break;

                case OptionQuoteViewColorProperties.QuoteBorderColor:
                    this.QuoteBorderColor = color;
                    break;

                case OptionQuoteViewColorProperties.QuoteSelectedBorderColor:
                    this.QuoteSelectedBorderColor = color;
                    break;

                case OptionQuoteViewColorProperties.QuoteSpreadBorderColor:
                    this.QuoteSpreadBorderColor = color;
                    break;

                case OptionQuoteViewColorProperties.QuoteSpreadBackground:
                    this.QuoteSpreadBackground = color;
                    break;

                // An enum value with no case here is ignored: nothing is stored and no event is
                // raised.
                default:
                    break;
            }
        }

        /// <summary>
        /// Sets the font family and the font color of one text area in a single call. It goes
        /// through two setters, so listeners receive two PropertyChanged events, one for the family
        /// and one for the color.
        /// </summary>
        public void SetPropertyFont(OptionQuoteViewFontProperties property, FontFamily fontFamily, Color color)
        {
            switch (property)
            {
                // In each case the family is assigned before the color, so a handler that runs on
                // the family event still sees the old color.
                case OptionQuoteViewFontProperties.BelowTheMoneyFont:
                    this.BelowTheMoneyFontFamily = fontFamily;
                    this.BelowTheMoneyFontColor = color;
                    break;

                case OptionQuoteViewFontProperties.AboveTheMoneyFont:
                    this.AboveTheMoneyFontFamily = fontFamily;
                    this.AboveTheMoneyFontColor = color;
                    break;

                case OptionQuoteViewFontProperties.StrikeFont:
                    this.StrikeFontFamily = fontFamily;
                    this.StrikeFontColor = color;
                    break;

                case OptionQuoteViewFontProperties.MainHeaderFont:
                    this.MainHeaderFontFamily = fontFamily;
                    this.MainHeaderFontColor = color;
                    break;

                case OptionQuoteViewFontProperties.BidAskHeaderFont:
                    this.BidAskHeaderFontFamily = fontFamily;
                    this.BidAskHeaderFontColor = color;
                    break;

                case OptionQuoteViewFontProperties.QuoteTitleFont:
                    this.QuoteTitleFontFamily = fontFamily;
                    this.QuoteTitleFontColor = color;
                    break;

                case OptionQuoteViewFontProperties.QuoteSpreadFont:
                    this.QuoteSpreadFontFamily = fontFamily;
                    this.QuoteSpreadFontColor = color;
                    break;

                // Enum values without a case leave every font and color as they were and raise no
                // event.
                default:
                    break;
            }

        }

        #endregion Instance Methods

        #region Properties

        /// <summary>
        /// Static defaults that apply until a setter replaces them. Because the fields are static,
        /// a change made through Instance is seen by every reader for the rest of the process.
        /// </summary>
        static private Color gridBorderColor = Colors.Gray;
        static private Color aboveTheMoneyBackgroundColor = Colors.White; // White
        /// <summary>
        /// The first FromArgb argument is the alpha channel, and 255 makes the color fully opaque;
        /// the other three are red, green and blue from 0 to 255.
        /// </summary>
        static private Color belowTheMoneyBackgroundColor = System.Windows.Media.Color.FromArgb(255, 167, 241, 250); // Light Blue
        static private Color invalidBidAskForegroundColor = System.Windows.Media.Color.FromArgb(255, 150, 150, 150); // Dark Gray
        static private Color optionBackgroundColor = System.Windows.Media.Color.FromArgb(255, 229, 229, 229); // Light Gray

        static private Color repeatButtonPressedTopGradientColor = Colors.DarkOrange;
        static private Color repeatButtonPressedBottomGradientColor = Colors.Orange;
        static private Color repeatButtonHoverTopGradientColor = Colors.White;
        static private Color repeatButtonHoverBottomGradientColor = Colors.Orange;

        static private Color repeatButtonPressedBorderColor = Colors.Black;
        static private Color repeatButtonHoverBorderColor = Colors.Black;

        static private Color mainHeaderFontColor = Colors.Black;
        static private Color bidAskHeaderFontColor = Colors.Black;
        static private Color bidAskHyperlinkHoverColor = Colors.DarkRed;

        static private Color optionBelowTheMoneyFontColor = Colors.Black;
        static private Color optionAboveTheMoneyFontColor = Colors.Black;

        static private Color strikeFontColor = Colors.Black;

        static private Color quoteTitleFontColor = Colors.Black;

        /// <summary>
        /// Same opaque ARGB form as the colors above, with equal red, green and blue parts, so the
        /// result is a neutral gray.
        /// </summary>
        static private Color cashQuoteItemBackground = System.Windows.Media.Color.FromArgb(255, 244, 244, 244); // Very light gray

        static private Color quoteHeaderBackground = System.Windows.Media.Color.FromArgb(255, 221, 221, 221); // Light gray

        static private Color quoteBorderColor = Colors.Gray;
        static private Color quoteSelectedBorderColor = Colors.DarkOrange;

        static private Color quoteSpreadBorderColor = Colors.White;
        static private Color quoteSpreadBackground = Colors.Black;
        static private Color quoteSpreadFontColor = Colors.White;

        /// <summary>
        /// Each FontFamily is built from a family name when the class is first used, and the same
        /// object is returned until a setter replaces it.
        /// </summary>
        static private FontFamily mainHeaderFontFamily = new FontFamily("Microsoft Sans Serif");
        static private FontFamily bidAskHeaderFontFamily = new FontFamily("Microsoft Sans Serif");

        static private FontFamily optionBelowTheMoneyFontFamily = new FontFamily("Microsoft Sans Serif");
        static private FontFamily optionAboveTheMoneyFontFamily = new FontFamily("Microsoft Sans Serif");

        static private FontFamily strikeFontFamily = new FontFamily("Tahoma");

        static private FontFamily quoteTitleFontFamily = new FontFamily("Microsoft Sans Serif");

        static private FontFamily quoteSpreadFontFamily = new FontFamily("Microsoft Sans Serif");


        // Grid border color
        public Color GridBorderColor
        {
            // Returns the static field, so reading this property on Instance gives the value last
            // written from anywhere in the process.
            get { return gridBorderColor; }
            set
            {
                // The field is written before the event is raised, so handlers that read the
                // property get the new value.
                gridBorderColor = value;
                // The event fires on every assignment, even when the new color equals the old one,
                // so each write makes bound views refresh.
                OnPropertyChanged("GridBorderColor");
            }
        }

        // Background above the money
        public Color AboveTheMoneyBackgroundColor
        {
            get { return aboveTheMoneyBackgroundColor; }
            set
            {
                aboveTheMoneyBackgroundColor = value;
                // The string must stay equal to the property name; if the property is renamed and
                // the string is not, bound views stop updating and no compile error appears.
                OnPropertyChanged("AboveTheMoneyBackgroundColor");
            }
        }  

        // Background below the money
        public Color BelowTheMoneyBackgroundColor
        {
            get { return belowTheMoneyBackgroundColor; }
            set
            {
                belowTheMoneyBackgroundColor = value;
                OnPropertyChanged("BelowTheMoneyBackgroundColor");
            }
        }


        //  Grey Color for Invalid Bid and Ask prices.
        public Color InvalidBidAskForegroundColor
        {
            get { return invalidBidAskForegroundColor; }
            set
            {
                invalidBidAskForegroundColor = value;
                OnPropertyChanged("InvalidBidAskForegroundColor");
            }
        }


        // Background color for the outside of the Option.
        public Color OptionBackgroundColor
        {
            get { return optionBackgroundColor; }
            set
            {
                optionBackgroundColor = value;
                OnPropertyChanged("OptionBackgroundColor");
            }
        }

        // Path to the repeat button icon file
        private static string repeatButtonIconFilePath;
        /// <summary>
        /// The backing field has no initializer, so this returns null until a caller assigns a
        /// path.
        /// </summary>
        public string RepeatButtonIconFilePath
        {
            get { return repeatButtonIconFilePath; }
            set
            {
                // Any string is stored as given, including null or an empty string; the setter
                // makes no check on the path.
                repeatButtonIconFilePath = value;
                OnPropertyChanged("RepeatButtonIconFilePath");
            }
        }

        /// <summary>
        /// No case in SetPropertyColor or SetPropertyFont covers the icon path, so
        /// RepeatButtonIconFilePath can only be set directly on its property. The four gradient
        /// colors that follow it can be set either here or by enum value.
        /// </summary>
        public Color RepeatButtonPressedTopGradientColor
        {
            get { return repeatButtonPressedTopGradientColor; }
            set
            {
                repeatButtonPressedTopGradientColor = value;
                OnPropertyChanged("RepeatButtonPressedTopGradientColor");
            }
        }

        public Color RepeatButtonPressedBottomGradientColor
        {
            get { return repeatButtonPressedBottomGradientColor; }
            set
            {
                repeatButtonPressedBottomGradientColor = value;
                OnPropertyChanged("RepeatButtonPressedBottomGradientColor");
            }
        }

        public Color RepeatButtonHoverTopGradientColor
        {
            get { return repeatButtonHoverTopGradientColor; }
            set
            {
                repeatButtonHoverTopGradientColor = value;
                OnPropertyChanged("RepeatButtonHoverTopGradientColor");
            }
        }

        public Color RepeatButtonHoverBottomGradientColor
        {
            get { return repeatButtonHoverBottomGradientColor; }
            set
            {
                repeatButtonHoverBottomGradientColor = value;
                OnPropertyChanged("RepeatButtonHoverBottomGradientColor");
            }
        }

        // The repeat button pressed state border color
        public Color RepeatButtonPressedBorderColor
        {
            get { return repeatButtonPressedBorderColor; }
            set
            {
                repeatButtonPressedBorderColor = value;
                OnPropertyChanged("RepeatButtonPressedBorderColor");
            }
        }

        // The repeat button cursor hover state border color
        public Color RepeatButtonHoverBorderColor
        {
            get { return repeatButtonHoverBorderColor; }
            set
            {
                repeatButtonHoverBorderColor = value;
                OnPropertyChanged("RepeatButtonHoverBorderColor");
            }
        }



        // Bid/ask hyperlink hover color.  This is the hyperlink color when the cursor hovers
        // over it.
        public Color BidAskHyperlinkHoverColor
        {
            get { return bidAskHyperlinkHoverColor; }
            set
            {
                bidAskHyperlinkHoverColor = value;
                OnPropertyChanged("BidAskHyperlinkHoverColor");
            }
        }

     
        // The color of text below the money
        public Color BelowTheMoneyFontColor
        {
            // The backing field is named optionBelowTheMoneyFontColor, but the raised name must be
            // the public property name, BelowTheMoneyFontColor, for bindings to match.
            get { return optionBelowTheMoneyFontColor; }
            set
            {
                optionBelowTheMoneyFontColor = value;
                OnPropertyChanged("BelowTheMoneyFontColor");
            }
        }

        public Color CashQuoteItemBackground
        {
            get { return cashQuoteItemBackground; }
            set
            {
                cashQuoteItemBackground = value;
                OnPropertyChanged("CashQuoteItemBackground");
            }
        }

        public Color QuoteHeaderBackground
        {
            get { return quoteHeaderBackground; }
            set
            {
                quoteHeaderBackground = value;
                OnPropertyChanged("QuoteHeaderBackground");
            }
        }

        public Color QuoteBorderColor
        {
            get { return quoteBorderColor; }
            set
            {
                quoteBorderColor = value;
                OnPropertyChanged("QuoteBorderColor");
            }
        }

        public Color QuoteSelectedBorderColor
        {
            get { return quoteSelectedBorderColor; }
            set
            {
                quoteSelectedBorderColor = value;
                OnPropertyChanged("QuoteSelectedBorderColor");
            }
        }

        public Color QuoteSpreadBorderColor
        {
            get { return quoteSpreadBorderColor; }
            set
            {
                quoteSpreadBorderColor = value;
                OnPropertyChanged("QuoteSpreadBorderColor");
            }
        }

        public Color QuoteSpreadBackground
        {
            get { return quoteSpreadBackground; }
            set
            {
                quoteSpreadBackground = value;
                OnPropertyChanged("QuoteSpreadBackground");
            }
        }

        public Color QuoteSpreadFontColor
        {
            get { return quoteSpreadFontColor; }
            set
            {
                quoteSpreadFontColor = value;
                OnPropertyChanged("QuoteSpreadFontColor");
            }
        }

        /// <summary>
        /// Written together with BelowTheMoneyFontColor when SetPropertyFont receives
        /// BelowTheMoneyFont.
        /// </summary>
        public FontFamily BelowTheMoneyFontFamily
        {
            get { return optionBelowTheMoneyFontFamily; }
            set
            {
                optionBelowTheMoneyFontFamily = value;
                OnPropertyChanged("BelowTheMoneyFontFamily");
            }
        }

        // The color of text above the money
        public Color AboveTheMoneyFontColor
        {
            // Reads optionAboveTheMoneyFontColor, whose default is black, set once with the other
            // static defaults.
            get { return optionAboveTheMoneyFontColor; }
            set
            {
                optionAboveTheMoneyFontColor = value;
                OnPropertyChanged("AboveTheMoneyFontColor");
            }
        }

        public FontFamily AboveTheMoneyFontFamily
        {
            get { return optionAboveTheMoneyFontFamily; }
            set
            {
                optionAboveTheMoneyFontFamily = value;
                OnPropertyChanged("AboveTheMoneyFontFamily");
            }
        }

        // The color of the Table Title 
        public Color MainHeaderFontColor
        {
            get { return mainHeaderFontColor; }
            set
            {
                mainHeaderFontColor = value;
                OnPropertyChanged("MainHeaderFontColor");
            }
        }

        /// <summary>
        /// Paired with MainHeaderFontColor; SetPropertyFont with MainHeaderFont writes this
        /// property first and the color second.
        /// </summary>
        public FontFamily MainHeaderFontFamily
        {
            get { return mainHeaderFontFamily; }
            set
            {
                mainHeaderFontFamily = value;
                OnPropertyChanged("MainHeaderFontFamily");
            }
        }

        public Color BidAskHeaderFontColor
        {
            get { return bidAskHeaderFontColor; }
            set
            {
                bidAskHeaderFontColor = value;
                OnPropertyChanged("BidAskHeaderFontColor");
            }
        }

        public FontFamily BidAskHeaderFontFamily
        {
            get { return bidAskHeaderFontFamily; }
            set
            {
                bidAskHeaderFontFamily = value;
                OnPropertyChanged("BidAskHeaderFontFamily");
            }
        }

        // The font color to use for the current market strike rate
        public Color StrikeFontColor
        {
            get { return strikeFontColor; }
            set
            {
                strikeFontColor = value;
                OnPropertyChanged("StrikeFontColor");
            }
        }

        // The strike font family to use for the current market strike rate.    
        public FontFamily StrikeFontFamily
        {
            // Starts as a different family from the other text areas, so strike values are drawn
            // in their own face until a caller changes it.
            get { return strikeFontFamily; }
            set
            {
                strikeFontFamily = value;
                OnPropertyChanged("StrikeFontFamily");
            }
        }

        public Color QuoteTitleFontColor
        {
            get { return quoteTitleFontColor; }
            set
            {
                quoteTitleFontColor = value;
                OnPropertyChanged("QuoteTitleFontColor");
            }
        }

        public FontFamily QuoteTitleFontFamily
        {
            // A null FontFamily is stored as given; the setter does no check, and the value
            // reaches any view bound to it.
            get { return  quoteTitleFontFamily; }
            set
            {
                quoteTitleFontFamily = value;
                OnPropertyChanged("QuoteTitleFontFamily");
            }
        }

        public FontFamily QuoteSpreadFontFamily
        {
            get { return quoteSpreadFontFamily; }
            set
            {
                quoteSpreadFontFamily = value;
                OnPropertyChanged("QuoteSpreadFontFamily");
            }
        }


        #endregion Properties

        #region Event Declarations, Handlers and On Methods

        /// <summary>
        /// Static initializers run in the order they appear in the class, so every default above is
        /// already set when this instance is created. The constructor does nothing, so creating the
        /// instance cannot fail or change any value.
        /// </summary>
        static OptionQuoteStyle instance = new OptionQuoteStyle();

        // This property provides singleton access to Option Quote Style.
        public static OptionQuoteStyle Instance
        {
            // Returns the same object on every call, so handlers added to PropertyChanged through
            // Instance stay attached for the life of the process.
            get
            {
                  return instance;
             }
        }

        /// <summary>
        /// Raised by every property setter with that property's name; a subscriber that is never
        /// removed is held by this shared instance.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;
        private void OnPropertyChanged(string name)
        {
            // Copies the delegate to a local first, so a handler removed on another thread between
            // the null check and the call cannot leave a null to be invoked.
            PropertyChangedEventHandler handler = PropertyChanged;

            // With no subscribers the delegate is null and nothing is raised, so setting a
            // property before any view binds only updates the field.
            if (handler != null)
            {
                // Passes this shared instance as the sender and the property name as the argument,
                // which WPF uses to find the bindings to refresh.
                handler(this, new System.ComponentModel.PropertyChangedEventArgs(name));
            }
        }

        #endregion Event Declarations, Handlers and On Methods
    }
}
