namespace PTPresentation.Controls
{
    using System;
    using System.ComponentModel;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Data;
    using System.Windows.Forms.Integration;
    using System.Windows.Input;
    using System.Windows.Interactivity;

    using PTPresentation.Util;
    using PTPresentation.ViewModels;

    using Telerik.Windows.Controls;

    using DrawingColor = System.Drawing.Color;
    using DrawingFont = System.Drawing.Font;
    using DrawingFontStyle = System.Drawing.FontStyle;
    using EventTrigger = System.Windows.Interactivity.EventTrigger;
    using MouseEventHandler = System.Windows.Forms.MouseEventHandler;
    using WindowStyle = PTPresentation.ViewModels.WindowStyle;
    using WinFormsControl = System.Windows.Forms.Control;
    using WindowsFormsHost = System.Windows.Forms.Integration.WindowsFormsHost;

    /// <summary>
    /// This is the options ticket tab item control
    /// </summary>
    public partial class OptionsTicketTabItemControl : UserControl
    {
        #region Variables

        /// <summary>
        /// This is the up down control width
        /// </summary>
        private const int UpDownControlWidth = 70;

        /// <summary>
        /// Public strike box whose Value mirrors OptionsStrike on the view model. Its font and
        /// colours are the template that InitializeUpDownControls and
        /// TicketViewStyle_PropertyChanged copy onto the other three boxes, so it is always styled
        /// first.
        /// </summary>
        public System.Windows.Forms.NumericUpDown strikeUpDownControl = new System.Windows.Forms.NumericUpDown();

        /// <summary>
        /// This is the price limit up down control
        /// </summary>
        public System.Windows.Forms.NumericUpDown priceLimitUpDownControl = new System.Windows.Forms.NumericUpDown();

        /// <summary>
        /// This is the price contingent stop up down control
        /// </summary>
        private System.Windows.Forms.NumericUpDown priceContStopUpDownControl = new System.Windows.Forms.NumericUpDown();

        /// <summary>
        /// This is the price contingent limit up down control
        /// </summary>
        private System.Windows.Forms.NumericUpDown priceContLimitUpDownControl = new System.Windows.Forms.NumericUpDown();

        /// <summary>
        /// This is the tool tip
        /// </summary>
        private System.Windows.Forms.ToolTip toolTip = new System.Windows.Forms.ToolTip();

        /// <summary>
        /// This represents the up down control data initialized
        /// </summary>
        private bool upDownControlDataInitialized;

        /// <summary>
        /// This is the strike value changed binder
        /// </summary>
        private DataContextMethodViewActionBinder strikeValueChangedBinder;

        /// <summary>
        /// This is the price limit value changed binder
        /// </summary>
        private DataContextMethodViewActionBinder priceLimitValueChangedBinder;

        /// <summary>
        /// This is the price contingent stop value changed binder
        /// </summary>
        private DataContextMethodViewActionBinder priceContStopValueChangedBinder;

        /// <summary>
        /// This is the price contingent limit value changed binder
        /// </summary>
        private DataContextMethodViewActionBinder priceContLimitValueChangedBinder;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the OptionsTicketTabItemControl class.
        /// </summary>
        public OptionsTicketTabItemControl()
        {
            // InitializeComponent must run first, because every named element used below (the four
            // hosts, the combo boxes, the radio buttons and the expander) is created by it and is
            // still null before this call.
            InitializeComponent();

            // The view model is not read in the constructor. Until DataContextChanged delivers
            // one, the boxes keep NumericUpDown defaults and the ValueChanged handlers ignore
            // input, because upDownControlDataInitialized is still false.
            this.DataContextChanged += new DependencyPropertyChangedEventHandler(this.OptionsTicketTabItemControl_DataContextChanged);

            // Each box gets the same wiring. KeyDown turns Tab into WPF focus moves, ValueChanged
            // pushes edits to the view model, and the box becomes the Child of its host at a fixed
            // width of UpDownControlWidth (70) device-independent units.
            this.strikeUpDownControl.AutoSize = true;
            this.strikeUpDownControl.KeyDown += new System.Windows.Forms.KeyEventHandler(this.strikeUpDownControl_KeyDown);
            this.strikeUpDownControl.ValueChanged += new EventHandler(this.strikeUpDownControl_ValueChanged);
            this.OptionsStrikeWinFormHost.Child = this.strikeUpDownControl;
            this.OptionsStrikeWinFormHost.Width = UpDownControlWidth;

            this.priceLimitUpDownControl.AutoSize = true;
            this.priceLimitUpDownControl.KeyDown += new System.Windows.Forms.KeyEventHandler(this.priceLimitUpDownControl_KeyDown);
            this.priceLimitUpDownControl.ValueChanged += new EventHandler(this.priceLimitUpDownControl_ValueChanged);
            this.RequestedPriceWinFormHost.Child = this.priceLimitUpDownControl;
            this.RequestedPriceWinFormHost.Width = UpDownControlWidth;

            this.priceContStopUpDownControl.AutoSize = true;
            this.priceContStopUpDownControl.KeyDown += new System.Windows.Forms.KeyEventHandler(this.priceContStopUpDownControl_KeyDown);
            this.priceContStopUpDownControl.ValueChanged += new EventHandler(this.priceContStopUpDownControl_ValueChanged);
            this.StopPriceWinformHost.Child = this.priceContStopUpDownControl;
            this.StopPriceWinformHost.Width = UpDownControlWidth;

            this.priceContLimitUpDownControl.AutoSize = true;
            this.priceContLimitUpDownControl.KeyDown += new System.Windows.Forms.KeyEventHandler(this.priceContLimitUpDownControl_KeyDown);
            this.priceContLimitUpDownControl.ValueChanged += new EventHandler(this.priceContLimitUpDownControl_ValueChanged);
            this.LimitPriceWinformHost.Child = this.priceContLimitUpDownControl;
            this.LimitPriceWinformHost.Width = UpDownControlWidth;

            // OwnerDraw makes the ToolTip raise Draw instead of painting itself, so ToolTip_Draw
            // can apply the theme colours. In this class tooltip text is set only on the strike
            // box, by UpdateUpDownControls.
            this.toolTip.OwnerDraw = true;
            this.toolTip.Draw += new System.Windows.Forms.DrawToolTipEventHandler(this.ToolTip_Draw);

            // Each WPF event trigger below fires a DataContextMethodViewActionBinder whose
            // MethodName names the handler to call. Combo box, radio button and expander events
            // are wired this way instead of through code-behind handlers.
            Interaction.GetTriggers(this.OptionsOrderTypeComboBox).Add(
                new EventTrigger("SelectionChanged")
                {
                    Actions = { new DataContextMethodViewActionBinder { MethodName = "OnOrderTypeSelectionChanged" } }
                });

            // Lot size listens to TextChanged rather than SelectionChanged, so it reacts to
            // changes of the text and not only to a pick from the list.
            Interaction.GetTriggers(this.OptionsLotSizeComboBox).Add(
                new EventTrigger("TextChanged")
                {
                Actions = { new DataContextMethodViewActionBinder { MethodName = "OnLotSizeChanged" } }
                });

            Interaction.GetTriggers(this.OptionsOrderTypeExtComboBox).Add(
                new EventTrigger("SelectionChanged")
                {
                Actions = { new DataContextMethodViewActionBinder { MethodName = "OnOrderTypeExtSelectionChanged" } }
                });

            // The expiry box also has OptionsExpiriesComboBox_SelectionChanged and
            // OptionsExpiriesComboBox_KeyUp in this class, which fill ExpiryText. This trigger's
            // binder is separate from them.
            Interaction.GetTriggers(this.OptionsExpiriesComboBox).Add(
                new EventTrigger("SelectionChanged")
                {
                    Actions = { new DataContextMethodViewActionBinder { MethodName = "OnOptionsExpiriesSelectionChanged" } }
                });

            // Call and Put use Click, so their binder runs on every click, including a click on a
            // button that is already checked.
            Interaction.GetTriggers(this.OptionsCallRadioButton).Add(
                new EventTrigger("Click")
                {
                Actions = { new DataContextMethodViewActionBinder { MethodName = "OnCallRadioButtonClick" } }
                });

            Interaction.GetTriggers(this.OptionsPutRadioButton).Add(
                new EventTrigger("Click")
                {
                Actions = { new DataContextMethodViewActionBinder { MethodName = "OnPutRadioButtonClick" } }
                });

            // Expanded and Collapsed get separate triggers on the same expander, each with its own
            // method name.
            Interaction.GetTriggers(this.ContingentExpander).Add(
                new EventTrigger("Expanded")
                {
                Actions = { new DataContextMethodViewActionBinder { MethodName = "OnContingentExpanderExpanded" } }
                });

            Interaction.GetTriggers(this.ContingentExpander).Add(
                new EventTrigger("Collapsed")
                {
                Actions = { new DataContextMethodViewActionBinder { MethodName = "OnContingentExpanderCollapsed" } }
                });

            // The four box binders are built by hand rather than as triggers. The NumericUpDown
            // boxes are Windows Forms controls, not WPF dependency objects, so Interaction
            // triggers cannot be attached to them. Each binder is attached to this control and
            // invoked explicitly from the matching ValueChanged handler.
            this.strikeValueChangedBinder = new DataContextMethodViewActionBinder();
            this.strikeValueChangedBinder.Attach(this);
            // OnStrikeValueChanged is also invoked from OptionsExpiriesComboBox_KeyUp when the
            // typed expiry text passes its short-text check.
            this.strikeValueChangedBinder.MethodName = "OnStrikeValueChanged";

            // Each binder's method name matches its box: requested price here, then contingent
            // stop and contingent limit below.
            this.priceLimitValueChangedBinder = new DataContextMethodViewActionBinder();
            this.priceLimitValueChangedBinder.Attach(this);
            this.priceLimitValueChangedBinder.MethodName = "OnRequestedPriceChanged";

            this.priceContStopValueChangedBinder = new DataContextMethodViewActionBinder();
            this.priceContStopValueChangedBinder.Attach(this);
            this.priceContStopValueChangedBinder.MethodName = "OnRequestedContingentStopChanged";

            this.priceContLimitValueChangedBinder = new DataContextMethodViewActionBinder();
            this.priceContLimitValueChangedBinder.Attach(this);
            this.priceContLimitValueChangedBinder.MethodName = "OnRequestedContingentLimitChanged";
        }

        #endregion // Constructors

        #region Methods

        /// <summary>
        /// This is the event handler for tool tip draw
        /// </summary>
        /// <param name="sender">This is the sender</param>
        /// <param name="e">This is the event argument</param>
        private void ToolTip_Draw(object sender, System.Windows.Forms.DrawToolTipEventArgs e)
        {
            // Colours are read from WindowStyle on every draw rather than cached. Each channel (A,
            // R, G, B) of the WPF colour is copied into a System.Drawing colour, the same
            // conversion GetDrawingColor performs.
            System.Windows.Media.Color color = WindowStyle.Instance.TextBoxFontColor;
            this.toolTip.ForeColor = DrawingColor.FromArgb(color.A, color.R, color.G, color.B);
            color = WindowStyle.Instance.TextBoxBackColor;
            this.toolTip.BackColor = DrawingColor.FromArgb(color.A, color.R, color.G, color.B);
            // Background, border and text are drawn in that order, so the text ends up on top of
            // the filled background.
            e.DrawBackground();
            e.DrawBorder();
            e.DrawText();
        }

        /// <summary>
        /// This is the event handler for priceContLimitUpDownControl key down
        /// </summary>
        /// <param name="sender">This is the sender</param>
        /// <param name="e"></param>
        private void priceContLimitUpDownControl_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            // Tab in the hosted box becomes a WPF focus move from its host: Shift+Tab goes to the
            // previous element and Tab to the next. ModifierKeys must equal exactly Shift. With
            // Ctrl+Shift+Tab the comparison fails and the else branch moves focus forward. Other
            // keys are left to the box.
            if (WinFormsControl.ModifierKeys == System.Windows.Forms.Keys.Shift
                && e.KeyCode == System.Windows.Forms.Keys.Tab)
            {
                this.LimitPriceWinformHost.MoveFocus(new TraversalRequest(FocusNavigationDirection.Previous));
            }
            else if (e.KeyCode == System.Windows.Forms.Keys.Tab)
            {
                this.LimitPriceWinformHost.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));
            }
        }

        /// <summary>
        /// This will return the drawing font style
        /// </summary>
        /// <returns>This returns the drawing font style</returns>
        private System.Drawing.FontStyle GetDrawingFontStyle()
        {
            // The WPF label FontStyle and FontWeight are mapped onto the System.Drawing flag enum.
            // Italic with Bold gives Bold|Italic, and Italic with any other weight gives Italic.
            if (TicketViewStyle.Instance.LabelFontStyle.Equals(FontStyles.Italic))
            {
                if (TicketViewStyle.Instance.LabelFontWeight.Equals(FontWeights.Bold))
                {
                    return DrawingFontStyle.Bold | DrawingFontStyle.Italic;
                }
                else
                {
                    return DrawingFontStyle.Italic;
                }
            }

            // A Normal style gives Bold or Regular in the same way. Only FontWeights.Bold counts
            // as bold, so SemiBold or ExtraBold map to a non-bold style.
            if (TicketViewStyle.Instance.LabelFontStyle.Equals(FontStyles.Normal))
            {
                if (TicketViewStyle.Instance.LabelFontWeight.Equals(FontWeights.Bold))
                {
                    return DrawingFontStyle.Bold;
                }
                else
                {
                    return DrawingFontStyle.Regular;
                }
            }

            // Any other style, such as Oblique, falls through to Regular whatever the weight.
            return DrawingFontStyle.Regular;
        }

        /// <summary>
        /// This will return the drawing color
        /// </summary>
        /// <param name="foreColor">This is the fore color</param>
        /// <returns>This returns the drawing color</returns>
        private System.Drawing.Color GetDrawingColor(System.Windows.Media.Color foreColor)
        {
            // Alpha is copied along with red, green and blue. For example, a WPF colour #80FF0000
            // becomes ARGB (128, 255, 0, 0).
            return System.Drawing.Color.FromArgb(foreColor.A, foreColor.R, foreColor.G, foreColor.B);
        }

        /// <summary>
        /// This is the event handler for priceContStopUpDownControl key down
        /// </summary>
        /// <param name="sender">This is the sender</param>
        /// <param name="e"></param>
        private void priceContStopUpDownControl_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            // Same Tab and Shift+Tab forwarding as the contingent limit box, routed through the
            // stop price host.
            if (WinFormsControl.ModifierKeys == System.Windows.Forms.Keys.Shift
                && e.KeyCode == System.Windows.Forms.Keys.Tab)
            {
                this.StopPriceWinformHost.MoveFocus(new TraversalRequest(FocusNavigationDirection.Previous));
            }
            else if (e.KeyCode == System.Windows.Forms.Keys.Tab)
            {
                this.StopPriceWinformHost.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));
            }
        }

        /// <summary>
        /// This is the event handler for priceLimitUpDownControl key down
        /// </summary>
        /// <param name="sender">This is the sender</param>
        /// <param name="e"></param>
        private void priceLimitUpDownControl_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            // Same Tab and Shift+Tab forwarding, routed through the requested price host.
            if (WinFormsControl.ModifierKeys == System.Windows.Forms.Keys.Shift
                && e.KeyCode == System.Windows.Forms.Keys.Tab)
            {
                this.RequestedPriceWinFormHost.MoveFocus(new TraversalRequest(FocusNavigationDirection.Previous));
            }
            else if (e.KeyCode == System.Windows.Forms.Keys.Tab)
            {
                this.RequestedPriceWinFormHost.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));
            }
        }

        /// <summary>
        /// This is the event handler for strikeUpDownControl key down
        /// </summary>
        /// <param name="sender">This is the sender</param>
        /// <param name="e"></param>
        private void strikeUpDownControl_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            // Same Tab and Shift+Tab forwarding, routed through the strike host.
            if (WinFormsControl.ModifierKeys == System.Windows.Forms.Keys.Shift
                && e.KeyCode == System.Windows.Forms.Keys.Tab)
            {
                this.OptionsStrikeWinFormHost.MoveFocus(new TraversalRequest(FocusNavigationDirection.Previous));
            }
            else if (e.KeyCode == System.Windows.Forms.Keys.Tab)
            {
                this.OptionsStrikeWinFormHost.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));
            }
        }

        /// <summary>
        /// This will initialize the up down controls
        /// </summary>
        /// 
        private delegate void InitializeControlsDelegate();
        /// <summary>
        /// Called through Dispatcher.Invoke from DataContextChanged each time a new
        /// OrderTicketOptionsTabViewModel arrives. The repeated casts require DataContext to be
        /// that view model type.
        /// </summary>
        private void InitializeUpDownControls()
        {
            // val holds each view-model value in turn while it is checked against its box's range.
            decimal val = 0.0m;
            // Cleared first so the ValueChanged handlers ignore every Value change caused below.
            // That covers both the explicit assignments and the adjustments NumericUpDown makes to
            // Value when Minimum or Maximum moves. Without it, setup would write back to the view
            // model and invoke the view-model methods as if the user had edited.
            this.upDownControlDataInitialized = false;

            // The font family comes from WindowStyle's text-box font, the point size is kept from
            // the box's current font, and bold and italic come from the ticket label style via
            // GetDrawingFontStyle.
            this.strikeUpDownControl.Font = new DrawingFont(WindowStyle.Instance.TextBoxFontFamily.Source, this.strikeUpDownControl.Font.Size, GetDrawingFontStyle());
            this.strikeUpDownControl.ForeColor = GetDrawingColor(WindowStyle.Instance.TextBoxFontColor);
            this.strikeUpDownControl.BackColor = GetDrawingColor(WindowStyle.Instance.TextBoxBackColor);
            // NumericUpDown keeps Minimum no greater than Maximum and keeps Value inside that
            // range. These assignments can therefore move Value, which the cleared flag absorbs.
            this.strikeUpDownControl.DecimalPlaces = (this.DataContext as OrderTicketOptionsTabViewModel).OptionsStrikeDecimalPlaces;
            this.strikeUpDownControl.Increment = (this.DataContext as OrderTicketOptionsTabViewModel).OptionsStrikeIncrement;
            this.strikeUpDownControl.Minimum = (this.DataContext as OrderTicketOptionsTabViewModel).OptionsStrikeMinimum;
            this.strikeUpDownControl.Maximum = (this.DataContext as OrderTicketOptionsTabViewModel).OptionsStrikeMaximum;

            // The view-model value is clamped into [Minimum, Maximum] before it is assigned,
            // because NumericUpDown.Value throws ArgumentOutOfRangeException outside its range.
            // Example: with a range of 10 to 50 and OptionsStrike at 60, 50 is written back to the
            // view model and the box then shows 50.
            val = (this.DataContext as OrderTicketOptionsTabViewModel).OptionsStrike;
            if (val < this.strikeUpDownControl.Minimum)
            {
                (this.DataContext as OrderTicketOptionsTabViewModel).OptionsStrike = this.strikeUpDownControl.Minimum;
            }
            else if (val > this.strikeUpDownControl.Maximum)
            {
                (this.DataContext as OrderTicketOptionsTabViewModel).OptionsStrike = this.strikeUpDownControl.Maximum;
            }

            // Reads the possibly clamped value back from the view model, so the box and the view
            // model agree.
            this.strikeUpDownControl.Value = (this.DataContext as OrderTicketOptionsTabViewModel).OptionsStrike;

            // The price box copies font and colours from the strike box. Only its step, precision,
            // range and value come from its own view-model properties.
            this.priceLimitUpDownControl.Font = this.strikeUpDownControl.Font;
            this.priceLimitUpDownControl.ForeColor = this.strikeUpDownControl.ForeColor;
            this.priceLimitUpDownControl.BackColor = this.strikeUpDownControl.BackColor;
            this.priceLimitUpDownControl.Increment = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedPriceIncrement;
            this.priceLimitUpDownControl.DecimalPlaces = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedPriceDecimalPlaces;
            this.priceLimitUpDownControl.Maximum = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedPriceMaximum;
            this.priceLimitUpDownControl.Minimum = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedPriceMinimum;

            // Same clamp for RequestedPrice. For example, with a minimum of 0.5 and RequestedPrice
            // at 0, 0.5 is stored in the view model before the box receives it.
            val = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedPrice;
            if (val < this.priceLimitUpDownControl.Minimum)
            {
                (this.DataContext as OrderTicketOptionsTabViewModel).RequestedPrice = this.priceLimitUpDownControl.Minimum;
            }
            else if (val > this.priceLimitUpDownControl.Maximum)
            {
                (this.DataContext as OrderTicketOptionsTabViewModel).RequestedPrice = this.priceLimitUpDownControl.Maximum;
            }

            this.priceLimitUpDownControl.Value = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedPrice;

            this.priceContStopUpDownControl.Font = this.strikeUpDownControl.Font;
            this.priceContStopUpDownControl.ForeColor = this.strikeUpDownControl.ForeColor;
            // The stop and limit boxes take the read-only background when their host is disabled
            // at this moment. WinFormHostEnabledChanged applies the same rule when a host's
            // IsEnabled changes later.
            this.priceContStopUpDownControl.BackColor = this.GetDrawingColor(this.StopPriceWinformHost.IsEnabled ? WindowStyle.Instance.TextBoxBackColor : WindowStyle.Instance.TextBoxReadOnlyBackColor);
            this.priceContStopUpDownControl.Increment = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentStopIncrement;
            this.priceContStopUpDownControl.DecimalPlaces = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentStopDecimalPlaces;
            this.priceContStopUpDownControl.Maximum = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentStopMaximum;
            this.priceContStopUpDownControl.Minimum = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentStopMinimum;

            // Same clamp for the contingent stop against its own range.
            val = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentStop;
            if (val < this.priceContStopUpDownControl.Minimum)
            {
                (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentStop = this.priceContStopUpDownControl.Minimum;
            }
            else if (val > this.priceContStopUpDownControl.Maximum)
            {
                (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentStop = this.priceContStopUpDownControl.Maximum;
            }

            this.priceContStopUpDownControl.Value = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentStop;

            this.priceContLimitUpDownControl.Font = this.strikeUpDownControl.Font;
            this.priceContLimitUpDownControl.ForeColor = this.strikeUpDownControl.ForeColor;
            this.priceContLimitUpDownControl.BackColor = this.GetDrawingColor(this.LimitPriceWinformHost.IsEnabled ? WindowStyle.Instance.TextBoxBackColor : WindowStyle.Instance.TextBoxReadOnlyBackColor);
            this.priceContLimitUpDownControl.Increment = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentLimitIncrement;
            this.priceContLimitUpDownControl.DecimalPlaces = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentLimitDecimalPlaces;
            this.priceContLimitUpDownControl.Maximum = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentLimitMaximum;
            this.priceContLimitUpDownControl.Minimum = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentLimitMinimum;

            // Same clamp for the contingent limit against its own range.
            val = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentLimit;
            if (val < this.priceContLimitUpDownControl.Minimum)
            {
                (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentLimit = this.priceContLimitUpDownControl.Minimum;
            }
            else if (val > this.priceContLimitUpDownControl.Maximum)
            {
                (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentLimit = this.priceContLimitUpDownControl.Maximum;
            }

            this.priceContLimitUpDownControl.Value = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentLimit;

            // From here on, Value changes count as edits and reach the view model through the
            // ValueChanged handlers.
            this.upDownControlDataInitialized = true;

            // Subscribing only after the clamps and Value assignments keeps any notifications
            // raised by those clamps from reaching UpdateUpDownControls mid-setup.
            // DataContextChanged removes this handler from the previous view model, so a view
            // model drives the boxes only while it is the DataContext.
            if (this.DataContext != null)
            {
                (this.DataContext as OrderTicketOptionsTabViewModel).PropertyChanged += this.OptionsTicketTabItemControl_PropertyChanged;
            }

            // Removing before adding keeps a single TicketViewStyle subscription from this
            // control, however many view models it receives, because the same delegate is used
            // each time.
            TicketViewStyle.Instance.PropertyChanged -= this.TicketViewStyle_PropertyChanged;
            TicketViewStyle.Instance.PropertyChanged += this.TicketViewStyle_PropertyChanged;
        }

        /// <summary>
        /// This is the event hanler for win form host enabled changed
        /// </summary>
        /// <param name="sender">This is the sender</param>
        /// <param name="e">This is the event argument</param>
        private void WinFormHostEnabledChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // The cast requires the sender to be a WindowsFormsHost. A host with no Child is
            // skipped.
            WindowsFormsHost host = (WindowsFormsHost)sender;
            if (host.Child != null)
            {
                // Same colour rule as InitializeUpDownControls: TextBoxBackColor when enabled and
                // TextBoxReadOnlyBackColor when disabled, converted through GetDrawingColor.
                host.Child.BackColor = this.GetDrawingColor(host.IsEnabled ? WindowStyle.Instance.TextBoxBackColor : WindowStyle.Instance.TextBoxReadOnlyBackColor);
            }
        }

        /// <summary>
        /// This is the event handler for options expiries selection changed
        /// </summary>
        /// <param name="sender">This is the sender</param>
        /// <param name="e"></param>
        private void OptionsExpiriesComboBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Only a selected index of 0 or more copies that item's display text into ExpiryText;
            // with -1 the previous ExpiryText is kept. DatePickerText is then set from ExpiryText
            // in either case.
            if ((this.DataContext as OrderTicketOptionsTabViewModel).OptionsExpirySelectedIndex >= 0)
            {
                (this.DataContext as OrderTicketOptionsTabViewModel).ExpiryText = (this.DataContext as OrderTicketOptionsTabViewModel).OptionsExpiriesCollection[(this.DataContext as OrderTicketOptionsTabViewModel).OptionsExpirySelectedIndex].display;
            }

            (this.DataContext as OrderTicketOptionsTabViewModel).DatePickerText = (this.DataContext as OrderTicketOptionsTabViewModel).ExpiryText;
        }

        /// <summary>
        /// This is the event handler for options expiries key up
        /// </summary>
        /// <param name="sender">This is the sender</param>
        /// <param name="e"></param>
        private void OptionsExpiriesComboBox_KeyUp(object sender, KeyEventArgs e)
        {
            // Same copy as the SelectionChanged handler, repeated on every key release, so
            // ExpiryText and DatePickerText follow keyboard use as well.
            if ((this.DataContext as OrderTicketOptionsTabViewModel).OptionsExpirySelectedIndex >= 0)
            {
                (this.DataContext as OrderTicketOptionsTabViewModel).ExpiryText = (this.DataContext as OrderTicketOptionsTabViewModel).OptionsExpiriesCollection[(this.DataContext as OrderTicketOptionsTabViewModel).OptionsExpirySelectedIndex].display;
            }

            (this.DataContext as OrderTicketOptionsTabViewModel).DatePickerText = (this.DataContext as OrderTicketOptionsTabViewModel).ExpiryText;

            // Lowercased with the current culture so both letter cases are treated alike. For
            // example, "3M" becomes "3m".
            string ExpryText = (this.DataContext as OrderTicketOptionsTabViewModel).ExpiryText.ToLower();
            // Only text of at most six characters is checked. "3m" (2 characters) passes, while
            // "ABCDEFGH" (8) is skipped whatever it contains.
            if (ExpryText.Length <= 6)
            {
                // If the short text contains any of d, w, m, n or y, the strike binder runs its
                // OnStrikeValueChanged method, just as a strike edit does. "3m" matches on m,
                // while "12345" matches nothing and invokes nothing.
                if (ExpryText.Contains("d") || ExpryText.Contains("w")
                || ExpryText.Contains("m") || ExpryText.Contains("n")
                || ExpryText.Contains("y"))
                {
                    this.strikeValueChangedBinder.InvokeMethod();
                }
            }
        }

        /// <summary>
        /// This is the event handler for date picker selection changed
        /// </summary>
        /// <param name="sender">This is the sender</param>
        /// <param name="e"></param>
        private void datePicker_SelectionChanged(object sender, RoutedEventArgs e)
        {
            // Only a chosen date is applied; clearing the picker leaves ExpiryText as it was. The
            // date is formatted with the pattern stored in PTStrings under the key
            // other.format.option.sheet.date.pattern.
            if (((RadDateTimePicker)this.datePicker).SelectedDate.HasValue)
            {
                (this.DataContext as OrderTicketOptionsTabViewModel).ExpiryText = ((RadDateTimePicker)this.datePicker).SelectedDate.Value.ToString(PTPresentation.Util.Strings.Instance.PTStrings.GetValue("other.format.option.sheet.date.pattern"));
            }
        }

        /// <summary>
        /// This is the event handler for ticket view style changed
        /// </summary>
        /// <param name="sender">This is the sender</param>
        /// <param name="e"></param>
        private void TicketViewStyle_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Any of the four label font properties rebuilds one Font and shares it with all four
            // boxes. The Font is built from LabelFontFamily, the strike box's current point size
            // and GetDrawingFontStyle. LabelFontSize also triggers this rebuild, with the size
            // carried over from the strike box.
            if ((e.PropertyName == "LabelFontFamily")
            || (e.PropertyName == "LabelFontSize")
            || (e.PropertyName == "LabelFontStyle")
            || (e.PropertyName == "LabelFontWeight"))
            {
                this.strikeUpDownControl.Font = new DrawingFont(TicketViewStyle.Instance.LabelFontFamily.Source, this.strikeUpDownControl.Font.Size, this.GetDrawingFontStyle());
                this.priceLimitUpDownControl.Font = this.strikeUpDownControl.Font;
                this.priceContStopUpDownControl.Font = this.strikeUpDownControl.Font;
                this.priceContLimitUpDownControl.Font = this.strikeUpDownControl.Font;
            }
            else if (e.PropertyName == "LabelForeground")
            {
                // A LabelForeground change converts LabelForegroundColor and assigns it to all
                // four boxes. Other property names are ignored.
                this.strikeUpDownControl.ForeColor = this.GetDrawingColor(TicketViewStyle.Instance.LabelForegroundColor);
                this.priceLimitUpDownControl.ForeColor = this.strikeUpDownControl.ForeColor;
                this.priceContStopUpDownControl.ForeColor = this.strikeUpDownControl.ForeColor;
                this.priceContLimitUpDownControl.ForeColor = this.strikeUpDownControl.ForeColor;
            }
        }

        /// <summary>
        /// This is the options ticket tab item control data context changed
        /// </summary>
        /// <param name="sender">This is the sender</param>
        /// <param name="e">This is the event argument</param>
        private void OptionsTicketTabItemControl_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // The quote control's sell and buy buttons are bound with an explicit Source of the
            // new DataContext, so their IsEnabled follows IsSellButtonEnabled and
            // IsBuyButtonEnabled on that object. SetBinding replaces the earlier binding on each
            // change, so no old view model stays bound to these buttons.
            Binding sellBinding = new Binding("IsSellButtonEnabled");
            sellBinding.Source = e.NewValue;
            BindingOperations.SetBinding(this.OptionsQuoteControl.sellButton, Button.IsEnabledProperty, sellBinding);

            Binding buyBinding = new Binding("IsBuyButtonEnabled");
            buyBinding.Source = e.NewValue;
            BindingOperations.SetBinding(this.OptionsQuoteControl.buyButton, Button.IsEnabledProperty, buyBinding);

            // The old view model loses this control's handler, so its later changes no longer
            // update these boxes.
            OrderTicketOptionsTabViewModel oldViewModel = e.OldValue as OrderTicketOptionsTabViewModel;
            if (oldViewModel != null)
            {
                oldViewModel.PropertyChanged -= this.OptionsTicketTabItemControl_PropertyChanged;
            }

            // Only a new OrderTicketOptionsTabViewModel initializes the boxes; null or any other
            // type leaves them as they were. Dispatcher.Invoke runs the initialization
            // synchronously, so it has finished before UpdateMarginDataVisibility runs.
            if (e.NewValue is OrderTicketOptionsTabViewModel)
            {
                this.Dispatcher.Invoke(new InitializeControlsDelegate(this.InitializeUpDownControls));
            }

            // Runs on every DataContext change but does nothing unless the new DataContext is the
            // options view model.
            UpdateMarginDataVisibility();
        }

        /// <summary>
        /// This is the update margin data visibility
        /// </summary>
        /// 
        private void UpdateMarginDataVisibility()
        {
            // Maps the two enable flags onto the buy and sell text panels. Buy only shows the buy
            // panels, sell only shows the sell panels, and neither hides all four.
            OrderTicketOptionsTabViewModel viewModel = this.DataContext as OrderTicketOptionsTabViewModel;
            if (viewModel != null)
            {
                if (viewModel.IsBuyButtonEnabled && !viewModel.IsSellButtonEnabled)
                {
                    this.BuyTextPanelUp.Visibility = Visibility.Visible;
                    this.BuyTextPanelDn.Visibility = Visibility.Visible;
                    this.SellTextPanelUp.Visibility = Visibility.Hidden;
                    this.SellTextPanelDn.Visibility = Visibility.Hidden;
                }
                else if (!viewModel.IsBuyButtonEnabled && viewModel.IsSellButtonEnabled)
                {
                    this.SellTextPanelUp.Visibility = Visibility.Visible;
                    this.SellTextPanelDn.Visibility = Visibility.Visible;
                    this.BuyTextPanelUp.Visibility = Visibility.Hidden;
                    this.BuyTextPanelDn.Visibility = Visibility.Hidden;
                }
                else if (viewModel.IsBuyButtonEnabled && viewModel.IsSellButtonEnabled)
                {
                    // With both buttons enabled the panels follow the mouse. They are hidden only
                    // when the pointer is over none of the four buy and sell buttons; otherwise
                    // they stay as the mouse-enter handlers set them.
                    if (!OptionsBuyButton.IsMouseOver && !OptionsSellButton.IsMouseOver && !OptionsQuoteControl.buyButton.IsMouseOver && !OptionsQuoteControl.sellButton.IsMouseOver)
                    {
                        this.SellTextPanelUp.Visibility = Visibility.Hidden;
                        this.SellTextPanelDn.Visibility = Visibility.Hidden;
                        this.BuyTextPanelUp.Visibility = Visibility.Hidden;
                        this.BuyTextPanelDn.Visibility = Visibility.Hidden;
                    }
                }
                else
                {
                    this.SellTextPanelUp.Visibility = Visibility.Hidden;
                    this.SellTextPanelDn.Visibility = Visibility.Hidden;
                    this.BuyTextPanelUp.Visibility = Visibility.Hidden;
                    this.BuyTextPanelDn.Visibility = Visibility.Hidden;
                }
            }
        }

        /// <summary>
        /// This is the update up down controls
        /// </summary>
        /// <param name="e">This is the event argument</param>
        private delegate void UpdateControlsDelegate(PropertyChangedEventArgs e);
        /// <summary>
        /// Applies one view-model property to its box. Value is assigned only when it differs. This
        /// ends the loop in which a box's ValueChanged writes the view model, the view model
        /// notifies, and this method would set the same Value again.
        /// </summary>
        private void UpdateUpDownControls(PropertyChangedEventArgs e)
        {
            if (e.PropertyName.Equals("OptionsStrike", StringComparison.InvariantCulture))
            {
                decimal value = (this.DataContext as OrderTicketOptionsTabViewModel).OptionsStrike;
                // Decimal equality ignores trailing zeros, so 1.50 and 1.5 count as equal and
                // Value is not reassigned.
                if (this.strikeUpDownControl.Value != value)
                {
                    this.strikeUpDownControl.Value = value;
                }
            }
            else if (e.PropertyName.Equals("OptionsStrikeMaximum", StringComparison.InvariantCulture))
            {
                decimal value = (this.DataContext as OrderTicketOptionsTabViewModel).OptionsStrikeMaximum;
                if (this.strikeUpDownControl.Maximum != value)
                {
                    // After Maximum changes, NumericUpDown may have pulled Value into the new
                    // range, so the box's Value is written back to the view model. Example:
                    // lowering Maximum from 100 to 50 while OptionsStrike is 80 leaves the box at
                    // 50 and sets OptionsStrike to 50. The resulting OptionsStrike notification
                    // finds the box already at 50 and stops.
                    this.strikeUpDownControl.Maximum = value;
                    (this.DataContext as OrderTicketOptionsTabViewModel).OptionsStrike = this.strikeUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals("OptionsStrikeMinimum", StringComparison.InvariantCulture))
            {
                decimal value = (this.DataContext as OrderTicketOptionsTabViewModel).OptionsStrikeMinimum;
                if (this.strikeUpDownControl.Minimum != value)
                {
                    // Same write-back after a Minimum change. For example, raising Minimum from 10
                    // to 20 with a value of 15 stores 20.
                    this.strikeUpDownControl.Minimum = value;
                    (this.DataContext as OrderTicketOptionsTabViewModel).OptionsStrike = this.strikeUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals("OptionsStrikeIncrement", StringComparison.InvariantCulture))
            {
                decimal value = (this.DataContext as OrderTicketOptionsTabViewModel).OptionsStrikeIncrement;
                // Increment only changes the arrow step and never moves Value, so no write-back
                // follows.
                if (this.strikeUpDownControl.Increment != value)
                {
                    this.strikeUpDownControl.Increment = value;
                }
            }
            else if (e.PropertyName.Equals("OptionsStrikeDecimalPlaces", StringComparison.InvariantCulture))
            {
                int value = (this.DataContext as OrderTicketOptionsTabViewModel).OptionsStrikeDecimalPlaces;
                if (this.strikeUpDownControl.DecimalPlaces != value)
                {
                    // A decimal-places change is followed by the same write-back, so the view
                    // model holds whatever Value the box reports after the change.
                    this.strikeUpDownControl.DecimalPlaces = value;
                    (this.DataContext as OrderTicketOptionsTabViewModel).OptionsStrike = this.strikeUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals("OptionStrikeToolTipText", StringComparison.InvariantCulture))
            {
                // The tooltip is reset only when the text differs. A null current text counts as
                // different, so the first text received is applied.
                string value = (this.DataContext as OrderTicketOptionsTabViewModel).OptionStrikeToolTipText;
                string toolTipText = this.toolTip.GetToolTip(this.strikeUpDownControl);
                if ((toolTipText == null) || !toolTipText.Equals(value, StringComparison.InvariantCulture))
                {
                    this.toolTip.SetToolTip(this.strikeUpDownControl, value);
                }
            }
            else if (e.PropertyName.Equals("RequestedPrice", StringComparison.InvariantCulture))
            {
                // The requested price, contingent stop and contingent limit branches below follow
                // the strike pattern for their own boxes. Value updates are guarded, a write-back
                // follows each range or precision change, none follows an increment change, and
                // there is no tooltip.
                decimal value = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedPrice;
                if (this.priceLimitUpDownControl.Value != value)
                {
                    this.priceLimitUpDownControl.Value = value;
                }
            }
            else if (e.PropertyName.Equals("RequestedPriceMaximum", StringComparison.InvariantCulture))
            {
                decimal value = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedPriceMaximum;
                if (this.priceLimitUpDownControl.Maximum != value)
                {
                    // Example: RequestedPriceMaximum dropping to 1.25 while the box shows 1.50
                    // leaves the box at 1.25, which then becomes RequestedPrice.
                    this.priceLimitUpDownControl.Maximum = value;
                    (this.DataContext as OrderTicketOptionsTabViewModel).RequestedPrice = this.priceLimitUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals("RequestedPriceMinimum", StringComparison.InvariantCulture))
            {
                decimal value = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedPriceMinimum;
                if (this.priceLimitUpDownControl.Minimum != value)
                {
                    this.priceLimitUpDownControl.Minimum = value;
                    (this.DataContext as OrderTicketOptionsTabViewModel).RequestedPrice = this.priceLimitUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals("RequestedPriceIncrement", StringComparison.InvariantCulture))
            {
                decimal value = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedPriceIncrement;
                if (this.priceLimitUpDownControl.Increment != value)
                {
                    this.priceLimitUpDownControl.Increment = value;
                }
            }
            else if (e.PropertyName.Equals("RequestedPriceDecimalPlaces", StringComparison.InvariantCulture))
            {
                int value = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedPriceDecimalPlaces;
                if (this.priceLimitUpDownControl.DecimalPlaces != value)
                {
                    this.priceLimitUpDownControl.DecimalPlaces = value;
                    (this.DataContext as OrderTicketOptionsTabViewModel).RequestedPrice = this.priceLimitUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals("RequestedContingentStop", StringComparison.InvariantCulture))
            {
                decimal value = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentStop;
                if (this.priceContStopUpDownControl.Value != value)
                {
                    this.priceContStopUpDownControl.Value = value;
                }
            }
            else if (e.PropertyName.Equals("RequestedContingentStopMaximum", StringComparison.InvariantCulture))
            {
                decimal value = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentStopMaximum;
                if (this.priceContStopUpDownControl.Maximum != value)
                {
                    // Same write-back for the contingent stop after its Maximum changes.
                    this.priceContStopUpDownControl.Maximum = value;
                    (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentStop = this.priceContStopUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals("RequestedContingentStopMinimum", StringComparison.InvariantCulture))
            {
                decimal value = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentStopMinimum;
                if (this.priceContStopUpDownControl.Minimum != value)
                {
                    this.priceContStopUpDownControl.Minimum = value;
                    (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentStop = this.priceContStopUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals("RequestedContingentStopIncrement", StringComparison.InvariantCulture))
            {
                decimal value = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentStopIncrement;
                if (this.priceContStopUpDownControl.Increment != value)
                {
                    this.priceContStopUpDownControl.Increment = value;
                }
            }
            else if (e.PropertyName.Equals("RequestedContingentStopDecimalPlaces", StringComparison.InvariantCulture))
            {
                int value = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentStopDecimalPlaces;
                if (this.priceContStopUpDownControl.DecimalPlaces != value)
                {
                    this.priceContStopUpDownControl.DecimalPlaces = value;
                    (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentStop = this.priceContStopUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals("RequestedContingentLimit", StringComparison.InvariantCulture))
            {
                decimal value = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentLimit;
                if (this.priceContLimitUpDownControl.Value != value)
                {
                    this.priceContLimitUpDownControl.Value = value;
                }
            }
            else if (e.PropertyName.Equals("RequestedContingentLimitMaximum", StringComparison.InvariantCulture))
            {
                decimal value = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentLimitMaximum;
                if (this.priceContLimitUpDownControl.Maximum != value)
                {
                    // Same write-back for the contingent limit after its Maximum changes.
                    this.priceContLimitUpDownControl.Maximum = value;
                    (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentLimit = this.priceContLimitUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals("RequestedContingentLimitMinimum", StringComparison.InvariantCulture))
            {
                decimal value = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentLimitMinimum;
                if (this.priceContLimitUpDownControl.Minimum != value)
                {
                    this.priceContLimitUpDownControl.Minimum = value;
                    (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentLimit = this.priceContLimitUpDownControl.Value;
                }
            }
            else if (e.PropertyName.Equals("RequestedContingentLimitIncrement", StringComparison.InvariantCulture))
            {
                decimal value = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentLimitIncrement;
                if (this.priceContLimitUpDownControl.Increment != value)
                {
                    this.priceContLimitUpDownControl.Increment = value;
                }
            }
            else if (e.PropertyName.Equals("RequestedContingentLimitDecimalPlaces", StringComparison.InvariantCulture))
            {
                int value = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentLimitDecimalPlaces;
                if (this.priceContLimitUpDownControl.DecimalPlaces != value)
                {
                    this.priceContLimitUpDownControl.DecimalPlaces = value;
                    (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentLimit = this.priceContLimitUpDownControl.Value;
                }
            }
        }

        /// <summary>
        /// This is the update expiry combo box
        /// </summary>
        /// <param name="e">This is the event argument</param>
        private void UpdateExpiryComboBox(PropertyChangedEventArgs e)
        {
            // Mirrors three view-model properties onto WPF elements and assigns each only when it
            // differs. Besides the expiry combo box, it also sets the date picker's Visibility.
            if (e.PropertyName.Equals("OptionsExpiriesIsReadOnly", StringComparison.InvariantCulture))
            {
                bool value = (this.DataContext as OrderTicketOptionsTabViewModel).OptionsExpiriesIsReadOnly;
                if (this.OptionsExpiriesComboBox.IsReadOnly != value)
                {
                    this.OptionsExpiriesComboBox.IsReadOnly = value;
                }
            }
            else if (e.PropertyName.Equals("OptionsExpiriesIsEditable", StringComparison.InvariantCulture))
            {
                bool value = (this.DataContext as OrderTicketOptionsTabViewModel).OptionsExpiriesIsEditable;
                if (this.OptionsExpiriesComboBox.IsEditable != value)
                {
                    this.OptionsExpiriesComboBox.IsEditable = value;
                }
            }
            else if (e.PropertyName.Equals("OptionsDatePickerVisibility", StringComparison.InvariantCulture))
            {
                Visibility value = (this.DataContext as OrderTicketOptionsTabViewModel).OptionsDatePickerVisibility;
                if (this.datePicker.Visibility != value)
                {
                    this.datePicker.Visibility = value;
                }
            }
        }

        /// <summary>
        /// This is the event handler for options ticket tab item control
        /// </summary>
        /// <param name="sender">This is the sender</param>
        /// <param name="e"></param>
        private void OptionsTicketTabItemControl_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Changes to the enable flags refresh the buy and sell text panels before the switch;
            // the switch then ignores these names.
            if (e.PropertyName.Equals("IsSellButtonEnabled", StringComparison.InvariantCulture) || e.PropertyName.Equals("IsBuyButtonEnabled", StringComparison.InvariantCulture))
            {
                UpdateMarginDataVisibility();
            }

            // The switch only chooses which control's thread to marshal to. Windows Forms boxes
            // use InvokeRequired and Invoke, while WPF elements use Dispatcher.CheckAccess and
            // Dispatcher.Invoke. Both calls wait until the update has run, and on the right thread
            // the update is called directly. Names not listed are ignored.
            switch (e.PropertyName)
            {
                case "OptionsStrike":
                case "OptionsStrikeMaximum":
                case "OptionsStrikeMinimum":
                case "OptionsStrikeIncrement":
                case "OptionsStrikeDecimalPlaces":
                case "OptionStrikeToolTipText":
                    // The strike tooltip text is routed with the strike properties because
                    // UpdateUpDownControls sets the tooltip on that box.
                    if (this.strikeUpDownControl.InvokeRequired)
                    {
                        // Control.Invoke runs UpdateUpDownControls on the thread that created the
                        // strike box, passing e through the object array.
                        this.strikeUpDownControl.Invoke(new UpdateControlsDelegate(this.UpdateUpDownControls), new object[] { e });
                    }
                    else
                    {
                        this.UpdateUpDownControls(e);
                    }
                    break;
                case "OptionsExpiriesIsReadOnly":
                case "OptionsExpiriesIsEditable":
                    if (!this.OptionsExpiriesComboBox.Dispatcher.CheckAccess())
                    {
                        // Dispatcher.Invoke hands e to UpdateExpiryComboBox on the combo box's
                        // thread.
                        this.OptionsExpiriesComboBox.Dispatcher.Invoke(new UpdateControlsDelegate(this.UpdateExpiryComboBox), new object[] { e });
                    }
                    else
                    {
                        this.UpdateExpiryComboBox(e);
                    }
                    break;
                case "OptionsDatePickerVisibility":
                    // The date picker's visibility is marshalled through the picker's own
                    // Dispatcher but handled by the same UpdateExpiryComboBox.
                    if (!this.datePicker.Dispatcher.CheckAccess())
                    {
                        this.datePicker.Dispatcher.Invoke(new UpdateControlsDelegate(this.UpdateExpiryComboBox), new object[] { e });
                    }
                    else
                    {
                        this.UpdateExpiryComboBox(e);
                    }
                    break;
                case "RequestedPrice":
                case "RequestedPriceMaximum":
                case "RequestedPriceMinimum":
                case "RequestedPriceIncrement":
                case "RequestedPriceDecimalPlaces":
                    // Requested-price names are marshalled through the price box;
                    // UpdateUpDownControls then picks the branch by name.
                    if (this.priceLimitUpDownControl.InvokeRequired)
                    {
                        this.priceLimitUpDownControl.Invoke(new UpdateControlsDelegate(this.UpdateUpDownControls), new object[] { e });
                    }
                    else
                    {
                        this.UpdateUpDownControls(e);
                    }
                    break;
                case "RequestedContingentStop":
                case "RequestedContingentStopMaximum":
                case "RequestedContingentStopMinimum":
                case "RequestedContingentStopIncrement":
                case "RequestedContingentStopDecimalPlaces":
                    if (this.priceContStopUpDownControl.InvokeRequired)
                    {
                        this.priceContStopUpDownControl.Invoke(new UpdateControlsDelegate(this.UpdateUpDownControls), new object[] { e });
                    }
                    else
                    {
                        this.UpdateUpDownControls(e);
                    }
                    break;
                case "RequestedContingentLimit":
                case "RequestedContingentLimitMaximum":
                case "RequestedContingentLimitMinimum":
                case "RequestedContingentLimitIncrement":
                case "RequestedContingentLimitDecimalPlaces":
                    if (this.priceContLimitUpDownControl.InvokeRequired)
                    {
                        this.priceContLimitUpDownControl.Invoke(new UpdateControlsDelegate(this.UpdateUpDownControls), new object[] { e });
                    }
                    else
                    {
                        this.UpdateUpDownControls(e);
                    }
                    break;
            }
        }

        /// <summary>
        /// This is the event handler for strike up down control value changed
        /// </summary>
        /// <param name="sender">This is the sender</param>
        /// <param name="e"></param>
        private void strikeUpDownControl_ValueChanged(object sender, EventArgs e)
        {
            // While InitializeUpDownControls is running, or before any view model has arrived,
            // Value changes are ignored here.
            if (!this.upDownControlDataInitialized)
            {
                return;
            }

            // The view model is written only when it differs, so a change that came from the view
            // model through UpdateUpDownControls is not written back again.
            decimal val = (this.DataContext as OrderTicketOptionsTabViewModel).OptionsStrike;
            if (this.strikeUpDownControl.Value != val)
            {
                (this.DataContext as OrderTicketOptionsTabViewModel).OptionsStrike = this.strikeUpDownControl.Value;
            }

            // The binder runs on every accepted change, even when the view model already held the
            // box's value, as happens when UpdateUpDownControls sets Value.
            this.strikeValueChangedBinder.InvokeMethod();
        }

        /// <summary>
        /// This is the event handler for price limit up down control value changed
        /// </summary>
        /// <param name="sender">This is the sender</param>
        /// <param name="e"></param>
        private void priceLimitUpDownControl_ValueChanged(object sender, EventArgs e)
        {
            // Same guard, conditional write-back and binder call as the strike handler, for
            // RequestedPrice and OnRequestedPriceChanged.
            if (!this.upDownControlDataInitialized)
            {
                return;
            }

            decimal val = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedPrice;
            if (this.priceLimitUpDownControl.Value != val)
            {
                (this.DataContext as OrderTicketOptionsTabViewModel).RequestedPrice = this.priceLimitUpDownControl.Value;
            }

            this.priceLimitValueChangedBinder.InvokeMethod();
        }

        /// <summary>
        /// This is the event handler for price contingent stop up down control value changed
        /// </summary>
        /// <param name="sender">This is the sender</param>
        /// <param name="e"></param>
        private void priceContStopUpDownControl_ValueChanged(object sender, EventArgs e)
        {
            // Same pattern for RequestedContingentStop and OnRequestedContingentStopChanged.
            if (!this.upDownControlDataInitialized)
            {
                return;
            }

            decimal val = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentStop;
            if (this.priceContStopUpDownControl.Value != val)
            {
                (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentStop = this.priceContStopUpDownControl.Value;
            }

            this.priceContStopValueChangedBinder.InvokeMethod();
        }

        /// <summary>
        /// This is the event handler for price contingent limit up down control value changed
        /// </summary>
        /// <param name="sender">This is the sender</param>
        /// <param name="e"></param>
        private void priceContLimitUpDownControl_ValueChanged(object sender, EventArgs e)
        {
            // Same pattern for RequestedContingentLimit and OnRequestedContingentLimitChanged.
            if (!this.upDownControlDataInitialized)
            {
                return;
            }

            decimal val = (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentLimit;
            if (this.priceContLimitUpDownControl.Value != val)
            {
                (this.DataContext as OrderTicketOptionsTabViewModel).RequestedContingentLimit = this.priceContLimitUpDownControl.Value;
            }

            this.priceContLimitValueChangedBinder.InvokeMethod();
        }

        /// <summary>
        /// This is the event handler for quote view button mouse enter
        /// </summary>
        /// <param name="sender">This is the sender</param>
        /// <param name="e"></param>
        private void QuoteViewButton_MouseEnter(object sender, MouseEventArgs e)
        {
            // Hover decides the panels only when both quote buttons are enabled. With one enabled,
            // UpdateMarginDataVisibility already shows that side and this handler leaves it alone.
            if (OptionsQuoteControl.buyButton.IsEnabled && OptionsQuoteControl.sellButton.IsEnabled)
            {
                // OriginalSource is cast with as, and the button is identified by its Command.
                // OrderCommands.Buy shows the buy panels and hides the sell ones,
                // OrderCommands.Sell does the reverse, and any other command changes nothing.
                Button btn = e.OriginalSource as Button;
                if (btn.Command == Commands.OrderCommands.Buy)
                {
                    this.BuyTextPanelUp.Visibility = Visibility.Visible;
                    this.BuyTextPanelDn.Visibility = Visibility.Visible;
                    this.SellTextPanelUp.Visibility = Visibility.Hidden;
                    this.SellTextPanelDn.Visibility = Visibility.Hidden;
                }
                else if (btn.Command == Commands.OrderCommands.Sell)
                {
                    this.SellTextPanelUp.Visibility = Visibility.Visible;
                    this.SellTextPanelDn.Visibility = Visibility.Visible;
                    this.BuyTextPanelUp.Visibility = Visibility.Hidden;
                    this.BuyTextPanelDn.Visibility = Visibility.Hidden;
                }
            }
        }
        /// <summary>
        /// This is the event handler for quote view button mouse leave
        /// </summary>
        /// <param name="sender">This is the sender</param>
        /// <param name="e"></param>
        private void QuoteViewButton_MouseLeave(object sender, MouseEventArgs e)
        {
            // Leaving hides all four panels, again only when both quote buttons are enabled.
            if (OptionsQuoteControl.buyButton.IsEnabled && OptionsQuoteControl.sellButton.IsEnabled)
            {
                this.SellTextPanelUp.Visibility = Visibility.Hidden;
                this.SellTextPanelDn.Visibility = Visibility.Hidden;
                this.BuyTextPanelUp.Visibility = Visibility.Hidden;
                this.BuyTextPanelDn.Visibility = Visibility.Hidden;
            }
        }

        /// <summary>
        /// This is the event handler for custom options sell button mouse enter
        /// </summary>
        /// <param name="sender">This is the sender</param>
        /// <param name="e"></param>
        private void OptionsSellButton_MouseEnter(object sender, MouseEventArgs e)
        {
            // These handlers check the enable states of OptionsBuyButton and OptionsSellButton
            // instead of the quote control's buttons. This one shows the sell panels and hides the
            // buy ones.
            if (OptionsBuyButton.IsEnabled && OptionsSellButton.IsEnabled)
            {
                this.SellTextPanelUp.Visibility = Visibility.Visible;
                this.SellTextPanelDn.Visibility = Visibility.Visible;
                this.BuyTextPanelUp.Visibility = Visibility.Hidden;
                this.BuyTextPanelDn.Visibility = Visibility.Hidden;
            }
        }

        /// <summary>
        /// This is the event handler for custom options sell buy button mouse leave
        /// </summary>

        /// <param name="sender">This is the sender</param>
        /// <param name="e"></param>
        private void OptionsSellBuyButton_MouseLeave(object sender, MouseEventArgs e)
        {
            // Leaving hides all four panels when both OptionsBuyButton and OptionsSellButton are
            // enabled.
            if (OptionsBuyButton.IsEnabled && OptionsSellButton.IsEnabled)
            {
                this.SellTextPanelUp.Visibility = Visibility.Hidden;
                this.SellTextPanelDn.Visibility = Visibility.Hidden;
                this.BuyTextPanelUp.Visibility = Visibility.Hidden;
                this.BuyTextPanelDn.Visibility = Visibility.Hidden;
            }
        }

        /// <summary>
        /// This is the event handler for custom options buy button mouse enter
        /// </summary>
        /// <param name="sender">This is the sender</param>
        /// <param name="e"></param>
        private void OptionsBuyButton_MouseEnter(object sender, MouseEventArgs e)
        {
            // Buy counterpart of OptionsSellButton_MouseEnter: the buy panels are shown and the
            // sell panels hidden, only when both buttons are enabled.
            if (OptionsBuyButton.IsEnabled && OptionsSellButton.IsEnabled)
            {
                this.BuyTextPanelUp.Visibility = Visibility.Visible;
                this.BuyTextPanelDn.Visibility = Visibility.Visible;
                this.SellTextPanelUp.Visibility = Visibility.Hidden;
                this.SellTextPanelDn.Visibility = Visibility.Hidden;
            }
        }

        #endregion // Methods
    }
}
