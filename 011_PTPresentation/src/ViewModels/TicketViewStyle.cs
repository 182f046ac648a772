using System.Windows;
using System.Windows.Media;

namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Colours and label font of the order tickets, and which of their parts show.
    /// </summary>
    public class TicketViewStyle : ColorStyle<TicketColorProperties>
    {
        private static readonly TicketViewStyle instance = new TicketViewStyle();

        private FontFamily labelFontFamily = DefaultFontFamily;

        private double labelFontSize = 11;

        private FontStyle labelFontStyle = FontStyles.Normal;

        private FontWeight labelFontWeight = FontWeights.Normal;

        private Brush labelForeground = Brushes.Black;

        private Color labelForegroundColor = Colors.Black;

        private bool showDottedLine;

        private bool showCommission;

        private bool showMarginImplication;

        private bool usePipsStyleForSellBuyButtons;

        private TicketViewStyle()
        {
        }

        public static TicketViewStyle Instance
        {
            get { return instance; }
        }

        public FontFamily LabelFontFamily
        {
            get { return this.labelFontFamily; }
            set
            {
                this.labelFontFamily = value;
                this.OnPropertyChanged("LabelFontFamily");
            }
        }

        public double LabelFontSize
        {
            get { return this.labelFontSize; }
            set
            {
                this.labelFontSize = value;
                this.OnPropertyChanged("LabelFontSize");
            }
        }

        public FontStyle LabelFontStyle
        {
            get { return this.labelFontStyle; }
            set
            {
                this.labelFontStyle = value;
                this.OnPropertyChanged("LabelFontStyle");
            }
        }

        public FontWeight LabelFontWeight
        {
            get { return this.labelFontWeight; }
            set
            {
                this.labelFontWeight = value;
                this.OnPropertyChanged("LabelFontWeight");
            }
        }

        /// <summary>
        /// A solid brush also sets LabelForegroundColor before the change is raised, so a listener
        /// to LabelForeground reads the new colour.
        /// </summary>
        public Brush LabelForeground
        {
            get { return this.labelForeground; }
            set
            {
                this.labelForeground = value;
                SolidColorBrush solid = value as SolidColorBrush;
                if (solid != null)
                {
                    this.labelForegroundColor = solid.Color;
                }
                this.OnPropertyChanged("LabelForeground");
            }
        }

        public Color LabelForegroundColor
        {
            get { return this.labelForegroundColor; }
            set
            {
                this.labelForegroundColor = value;
                this.OnPropertyChanged("LabelForegroundColor");
            }
        }

        public bool ShowDottedLine
        {
            get { return this.showDottedLine; }
            set
            {
                this.showDottedLine = value;
                this.OnPropertyChanged("ShowDottedLine");
            }
        }

        public bool ShowCommission
        {
            get { return this.showCommission; }
            set
            {
                this.showCommission = value;
                this.OnPropertyChanged("ShowCommission");
            }
        }

        public bool ShowMarginImplication
        {
            get { return this.showMarginImplication; }
            set
            {
                this.showMarginImplication = value;
                this.OnPropertyChanged("ShowMarginImplication");
            }
        }

        public bool UsePipsStyleForSellBuyButtons
        {
            get { return this.usePipsStyleForSellBuyButtons; }
            set
            {
                this.usePipsStyleForSellBuyButtons = value;
                this.OnPropertyChanged("UsePipsStyleForSellBuyButtons");
            }
        }
    }
}
