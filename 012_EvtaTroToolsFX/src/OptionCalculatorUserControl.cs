using System;
using System.Linq;
using DevExpress.XtraEditors;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.DevEx.BindingHelpers;
using EvtaTro.Tools.Common.UI.DevEx.Controls;

namespace EvtaTro.Tools.OptionCalculator.UI.DevEx
{
    /// <summary>
    /// The option calculator: the option's inputs, its premium and greeks, recalculated on every
    /// change; Execute sends the option as an order.
    /// </summary>
    public class OptionCalculatorUserControl : EvtaTroToolsUserControl
    {
        private readonly FieldsPanel m_Inputs = new FieldsPanel();
        private readonly FieldsPanel m_Results = new FieldsPanel();
        private readonly PTDevxLookUpEdit m_Symbol, m_Type, m_BuySell, m_Expiry;
        private readonly SpinEdit m_Strike, m_Quantity, m_Spot, m_Volatility, m_Domestic, m_Foreign;
        private readonly TextEdit m_Premium, m_Amount, m_Delta, m_Gamma, m_Vega, m_Theta, m_Days;
        private OptionCalculatorViewModel m_ViewModel;
        private bool m_Showing;

        public OptionCalculatorUserControl(ILanguageService languageService) : base(languageService)
        {
            m_Symbol = m_Inputs.Add("lbl.symbol.titlecase", new PTDevxLookUpEdit(), 100);
            m_Type = m_Inputs.Add("col.type", new PTDevxLookUpEdit(), 70);
            m_BuySell = m_Inputs.Add("label.bs.titlecase", new PTDevxLookUpEdit(), 70);
            m_Expiry = m_Inputs.Add("lbl.expiry", new PTDevxLookUpEdit(), 100);
            m_Strike = m_Inputs.AddSpin("lbl.strike", 5, 90);
            m_Quantity = m_Inputs.AddSpin("col.quantity", 0, 70);
            m_Inputs.NewRow();
            m_Spot = m_Inputs.AddSpin("label.spot.titlecase", 5, 90);
            m_Volatility = m_Inputs.AddSpin("label.volatility.titlecase", 4, 90);
            m_Domestic = m_Inputs.AddSpin("label.domestic.rate.titlecase", 4, 90);
            m_Foreign = m_Inputs.AddSpin("label.foreign.rate.titlecase", 4, 90);
            m_Inputs.AddButton("label.defaults.titlecase", (sender, e) => Change(m_ViewModel.Defaults));
            m_Inputs.AddButton("label.execute.titlecase", (sender, e) => OnExecuteClick());
            m_Premium = m_Results.Add("col.premium", new TextEdit(), 100);
            m_Amount = m_Results.Add("label.amount.titlecase", new TextEdit(), 100);
            m_Delta = m_Results.Add("col.delta", new TextEdit(), 90);
            m_Gamma = m_Results.Add("col.gamma", new TextEdit(), 90);
            m_Vega = m_Results.Add("col.vega", new TextEdit(), 90);
            m_Theta = m_Results.Add("col.theta", new TextEdit(), 90);
            m_Days = m_Results.Add("label.days.titlecase", new TextEdit(), 70);
            foreach (var result in new[] { m_Premium, m_Amount, m_Delta, m_Gamma, m_Vega, m_Theta, m_Days })
                result.Properties.ReadOnly = true;
            Controls.Add(m_Results);
            Controls.Add(m_Inputs);
            Size = new System.Drawing.Size(845, 635);
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            m_ViewModel = new OptionCalculatorViewModel(EvtaTroTraderService);
            OnViewModelCreated(m_ViewModel);
            UpdateOnCultureChange();
            m_Type.SetupLookUpEdit(TypeData.Items(LanguageService, Types.Call, Types.Put), new TypeData(LanguageService, Types.Call), (sender, args) => Change(m_ViewModel.Defaults));
            var sides = TypeData.BuySellItems(LanguageService);
            m_BuySell.SetupLookUpEdit(sides, sides[0], (sender, args) => Change(null));
            m_Strike.EditValueChanged += (sender, args) => Change(m_ViewModel.Defaults);
            foreach (var input in new[] { m_Quantity, m_Spot, m_Volatility, m_Domestic, m_Foreign })
                input.EditValueChanged += (sender, args) => Change(null);
            if (m_ViewModel.Symbols.Length > 0)
            {
                m_Symbol.SetupLookUpEdit(m_ViewModel.Symbols, m_ViewModel.Symbols[0], (sender, args) => Change(() => m_ViewModel.SelectSymbol(m_Symbol.GetEditValue<SymbolData>().DisplayText)));
                Change(() => m_ViewModel.SelectSymbol(m_ViewModel.Symbols[0].DisplayText));
            }
            OnLoaded();
        }

        protected override void UpdateOnCultureChange()
        {
            m_Inputs.UpdateCaptions(LanguageService);
            m_Results.UpdateCaptions(LanguageService);
        }

        /// <summary>Takes the inputs, runs the change, shows the inputs it set and the results.</summary>
        private void Change(Action change)
        {
            if (m_Showing || m_ViewModel?.Symbol == null && change == null)
                return;
            var vm = m_ViewModel;
            if (vm.Symbol != null)
            {
                vm.Type = (Types)m_Type.EditValue;
                vm.BuySell = (BuySell)m_BuySell.EditValue;
                vm.Expiry = (DateTime?)m_Expiry.EditValue ?? vm.Expiry;
                vm.Strike = (double)m_Strike.Value;
                vm.Quantity = (int)m_Quantity.Value;
                vm.Spot = (double)m_Spot.Value;
                vm.Volatility = (double)m_Volatility.Value;
                vm.Domestic = (double)m_Domestic.Value;
                vm.Foreign = (double)m_Foreign.Value;
            }
            change?.Invoke();
            vm.Calculate();
            m_Showing = true;
            try
            {
                if (!ReferenceEquals(m_Expiry.Properties.DataSource, vm.Expiries))
                    m_Expiry.SetupLookUpEdit(vm.Expiries, vm.Expiries.First(t => t.Value == vm.Expiry), (sender, args) => Change(m_ViewModel.Defaults));
                m_Strike.Value = (decimal)vm.Strike;
                m_Quantity.Value = vm.Quantity;
                m_Spot.Value = (decimal)vm.Spot;
                m_Volatility.Value = (decimal)vm.Volatility;
                m_Domestic.Value = (decimal)vm.Domestic;
                m_Foreign.Value = (decimal)vm.Foreign;
                m_Premium.Text = vm.Premium.ToString("N" + vm.Decimals);
                m_Amount.Text = vm.Amount.ToString("N2");
                m_Delta.Text = vm.Delta.ToString("N4");
                m_Gamma.Text = vm.Gamma.ToString("N4");
                m_Vega.Text = vm.Vega.ToString("N6");
                m_Theta.Text = vm.Theta.ToString("N6");
                m_Days.Text = vm.Days.ToString("N2");
            }
            finally
            {
                m_Showing = false;
            }
        }
    }
}
