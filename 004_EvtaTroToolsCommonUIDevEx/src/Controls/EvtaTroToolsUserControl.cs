/*
 * Base user control for the tool views that connects language, style and trader services and runs
 * order execution through a view model. A derived control passes the language service to the
 * constructor. It later receives StyleService, which builds the helper, applies styles and creates
 * the style object, and it registers its view model through OnViewModelCreated before
 * OnExecuteClick can run. Culture changes reach derived classes through UpdateOnCultureChange once
 * OnLoaded has subscribed, and Dispose releases both the view model and that subscription.
 * Visibility and enabled-state changes are marshalled onto the UI thread when they are called from
 * another thread.
 */
using DevExpress.XtraEditors;
using System;
using System.Windows.Forms;
using EvtaTro.Tools.Common.Data;
using EvtaTro.Tools.Common.Interfaces;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Services.Style;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.Utils;
using EvtaTro.Tools.Common.ViewModel;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public partial class EvtaTroToolsUserControl : XtraUserControl, IEvtaTroToolsUserControl
    {
        private IStyleService m_StyleService;
        private StyleHelper m_StyleHelper;
        private object m_Style;
        private ViewModelBase m_ViewModel;
        /// <summary>
        /// Set by OnBeforeClose; it is volatile so that threads other than the UI thread read the
        /// current value instead of a cached one.
        /// </summary>
        protected volatile bool isControlClosing = false;

        /// <summary>
        /// Single-element arrays built in the constructor for derived controls to use. Each holds
        /// one entry with empty text, zero numbers, DateTime.MinValue or the default Types value.
        /// </summary>
        protected SymbolData[] m_blankSymbol;
        protected TenorData[] m_blankTenor;
        protected StrikeData[] m_blankStrike;
        protected TypeData[] m_blankType;
        protected string[] m_blankDataString;

        protected EvtaTroToolsUserControl(ILanguageService languageService)
        {
            LanguageService = languageService;

            m_blankSymbol = new SymbolData[] {new SymbolData(string.Empty, 0)};
            m_blankDataString = new string[] {string.Empty};
            m_blankTenor = new TenorData[] { new TenorData(string.Empty, DateTime.MinValue) };
            m_blankStrike = new StrikeData[] {new StrikeData(0, 0.0)};
            m_blankType = new TypeData[] { new TypeData(languageService, default(Types)) };
        }

        public bool IsLoaded { get; private set; }
        public event EventHandler Loaded;

        protected virtual void ResetStyle()
        {
        }

        public virtual void Reload()
        {
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            // Localizer.Active is a static DevExpress setting, so each load replaces the editor
            // localizer for every DevExpress editor in the process with one bound to this
            // control's language service.
            DevExpress.XtraEditors.Controls.Localizer.Active = new EditorsLocalizer(LanguageService);
        }

        /// <summary>
        /// Sets IsLoaded before raising Loaded, so handlers already see it as true. The culture
        /// subscription also starts only here, so culture changes made before this call are not
        /// passed on to UpdateOnCultureChange.
        /// </summary>
        protected virtual void OnLoaded()
        {
            IsLoaded = true;

            if (LanguageService != null)
            {
                // make sure we only register one CultureChanged event
                LanguageService.CultureChanged -= m_LanguageService_CultureChanged;
                LanguageService.CultureChanged += m_LanguageService_CultureChanged;
            }

            Loaded?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>
        /// Invoke is synchronous, so a caller on another thread waits until the direct child
        /// controls are hidden. The user control itself stays visible.
        /// </summary>
        public void HideContents()
        {
            if (this.InvokeRequired)
            {
                this.Invoke(new Action<bool>(SetControlsVisibility), new object[] {false});
                return;
            }

            SetControlsVisibility(false);
        }

        public void ShowContents()
        {
            if (this.InvokeRequired)
            {
                this.Invoke(new Action<bool>(SetControlsVisibility), new object[] {true});
                return;
            }

            SetControlsVisibility(true);
        }

        public IEvtaTroTraderService EvtaTroTraderService { protected get; set; }

        public ILanguageService LanguageService { get; }

        private void m_LanguageService_CultureChanged(object sender, EventArgs e)
        {
            UpdateOnCultureChange();
        }

        /// <summary>
        /// Setting this runs the style set-up in order: a new StyleHelper applies styles to the
        /// control tree, CreateStyle builds the style object for StyleType, and then ResetStyle
        /// lets a derived class read its values. The value must not be null, because CreateStyle is
        /// called on it. Each assignment replaces the earlier helper and style.
        /// </summary>
        public IStyleService StyleService
        {
            protected get { return m_StyleService; }
            set
            {
                m_StyleService = value;
                m_StyleHelper = new StyleHelper(m_StyleService);
                m_StyleHelper.ApplyStyles(this);
                m_Style = m_StyleService.CreateStyle(StyleType);
                ResetStyle();
            }
        }

        /// <summary>
        /// Casts the stored style object. It is null until StyleService has been set, and it throws
        /// InvalidCastException if CreateStyle returned something that is not an IStyle.
        /// </summary>
        public IStyle Style
        {
            get { return (IStyle) m_Style; }
        }

        public virtual void OnBeforeClose()
        {
            isControlClosing = true;
        }

        protected void OnViewModelCreated(ViewModelBase viewModel)
        {
            if (viewModel == null)
                throw new ArgumentNullException(nameof(viewModel));

            m_ViewModel = viewModel;
        }

        /// <summary>
        /// The order matters. The culture is applied first so the confirmation text appears in the
        /// current language, and the optional Yes/No prompt can cancel before anything runs. The
        /// finally block re-enables the control even when ExecuteOrders throws. OnViewModelCreated
        /// must have been called beforehand, or m_ViewModel is null.
        /// </summary>
        protected void OnExecuteClick()
        {
            if (LanguageService != null)
            {
                LanguageService.ApplyCulture();
            }

            // Read on every click, so a configuration change takes effect without reloading the
            // control.
            var isExecutionModeConfirmationRequired = ConfigurationHelper.GetValue<bool>("showExecuteConfirmationMessage");
            if (isExecutionModeConfirmationRequired && (GetShowMessageResult() == DialogResult.No))
                return;

            try
            {
                ShowWorking();
                m_ViewModel.ExecuteOrders();
            }
            finally
            {
                HideWorking();
            }
        }

        /// <summary>
        /// Unchecked cast of the style created in the StyleService setter; TStyle must match that
        /// runtime type.
        /// </summary>
        protected TStyle GetStyle<TStyle>()
        {
            return (TStyle) m_Style;
        }

        protected StyleHelper StyleHelper
        {
            get { return m_StyleHelper; }
        }

        /// <summary>
        /// BeginInvoke queues the disable and returns at once, unlike the synchronous Invoke in
        /// HideContents, so a worker thread is not blocked. Setting Enabled to false on this
        /// control also disables its children.
        /// </summary>
        protected void ShowWorking()
        {
            WaitControl.StartAnimation();
            if (InvokeRequired)
            {
                BeginInvoke(new Action<bool>(EnableControls), new object[] { false });
                return;
            }

            EnableControls(false);
        }

        protected void HideWorking() 
        {
            WaitControl.StopAnimation();
            if (InvokeRequired)
            {
                BeginInvoke(new Action<bool>(EnableControls), new object[] { true });
                return;
            }

            EnableControls(true);
        }

        /// <summary>
        /// Disposes WaitControl outright instead of stopping its animation, and it does not
        /// re-enable the control as HideWorking does.
        /// </summary>
        protected void ForceHideWorking()
        {
            WaitControl.Dispose();
        }

        protected static void ShowMessage(string message, string caption)
        {
            MessageBox.Show(message, caption, MessageBoxButtons.OK);
        }

        /// <summary>
        /// Returns the user's choice, and OnExecuteClick aborts only on No. Both strings come from
        /// the language service, which must be set at this point.
        /// </summary>
        private DialogResult GetShowMessageResult()
        {
            return MessageBox.Show(
                LanguageService.GetString("tools.risk.message.executetext"),
                LanguageService.GetString("tools.risk.message.executecaption"),
                MessageBoxButtons.YesNo, MessageBoxIcon.Question);
        }

        private void SetControlsVisibility(bool visible)
        {
            foreach (var control in Controls)
            {
                ((Control) control).Visible = visible;
            }
        }

        private void EnableControls(bool enable)
        {
            Enabled = enable;
        }

        protected virtual void UpdateOnCultureChange()
        {
        }

        /// <summary>
        /// Detaching CultureChanged matters if the language service outlives this control.
        /// Otherwise the service keeps a reference to the disposed control and keeps calling
        /// UpdateOnCultureChange.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (m_ViewModel != null)
                {
                    m_ViewModel.Dispose();
                }

                if (LanguageService != null)
                {
                    LanguageService.CultureChanged -= m_LanguageService_CultureChanged;
                }
            }

            base.Dispose(disposing);
        }
    }
}
