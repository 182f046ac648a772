using System;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.DevEx.BindingHelpers;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EvtaTro.Tools.StrategyOptimizer.UI.DevEx.Controls;
using EvtaTro.Tools.StrategyOptimizer.View.Data;
using EvtaTro.Tools.StrategyOptimizer.View.ViewModel;

namespace EvtaTro.Tools.StrategyOptimizer.UI.DevEx
{
    /// <summary>
    /// The strategy optimizer: a strategy on a symbol and expiry, its inputs (taken from the
    /// symbol's prices, then editable), the analysis grid of its profit and loss, and its guide.
    /// Execute sends the strategy's legs as orders.
    /// </summary>
    public class StrategyOptimizerUserControl : EvtaTroToolsUserControl
    {
        private readonly FieldsPanel m_Fields = new FieldsPanel();
        private readonly PTDevxLookUpEdit m_Symbol;
        private readonly PTDevxLookUpEdit m_Expiry;
        private readonly PTDevxLookUpEdit m_Strategy;
        private readonly SpinEdit m_Last;
        private readonly SpinEdit m_AtTheMoneyStrike;
        private readonly SpinEdit m_StrikeIncrement;
        private readonly SpinEdit m_Domestic;
        private readonly SpinEdit m_Foreign;
        private readonly SpinEdit m_Factor;
        private readonly AnalysisGrid m_Grid = new AnalysisGrid { Dock = DockStyle.Fill };
        private StrategyOptimizerViewModel m_ViewModel;
        private GuideView m_GuideView;

        public StrategyOptimizerUserControl(ILanguageService languageService) : base(languageService)
        {
            m_Symbol = m_Fields.Add("lbl.symbol.titlecase", new PTDevxLookUpEdit(), 100);
            m_Expiry = m_Fields.Add("lbl.expiry", new PTDevxLookUpEdit(), 100);
            m_Strategy = m_Fields.Add("label.strategy.titlecase", new PTDevxLookUpEdit(), 200);
            m_Fields.AddButton("label.calculate.titlecase", (sender, e) => Calculate());
            m_Fields.AddButton("label.guide.titlecase", (sender, e) => ShowGuide());
            m_Fields.AddButton("label.execute.titlecase", (sender, e) => OnExecuteClick());
            m_Fields.NewRow();
            m_Last = m_Fields.AddSpin("label.last.titlecase", 5, 90);
            m_AtTheMoneyStrike = m_Fields.AddSpin("label.atm.strike.titlecase", 5, 90);
            m_StrikeIncrement = m_Fields.AddSpin("label.strike.increment.titlecase", 5, 90);
            m_Domestic = m_Fields.AddSpin("label.domestic.rate.titlecase", 4, 90);
            m_Foreign = m_Fields.AddSpin("label.foreign.rate.titlecase", 4, 90);
            m_Factor = m_Fields.AddSpin("label.factor.titlecase", 0, 90);
            Controls.Add(m_Grid);
            Controls.Add(m_Fields);
            Size = new System.Drawing.Size(1080, 580);
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            m_ViewModel = new StrategyOptimizerViewModel(EvtaTroTraderService, LanguageService);
            OnViewModelCreated(m_ViewModel);
            m_Grid.Setup(LanguageService);
            UpdateOnCultureChange();
            m_Strategy.SetupLookUpEdit(m_ViewModel.Strategies, m_ViewModel.Strategies[0], (sender, args) => Calculate());
            if (m_ViewModel.Symbols.Length > 0)
            {
                m_Symbol.SetupLookUpEdit(m_ViewModel.Symbols, m_ViewModel.Symbols[0], SymbolChanged);
                SymbolChanged(this, EventArgs.Empty);
            }
            OnLoaded();
        }

        protected override void ResetStyle()
        {
            m_Grid.ResetStyle(GetStyle<CommonStyle>());
        }

        protected override void UpdateOnCultureChange()
        {
            m_Fields.UpdateCaptions(LanguageService);
        }

        public override void OnBeforeClose()
        {
            base.OnBeforeClose();
            m_GuideView?.Close();
        }

        /// <summary>The symbol's expiries and inputs from its prices.</summary>
        private void SymbolChanged(object sender, EventArgs e)
        {
            m_ViewModel.SelectSymbol(m_Symbol.GetEditValue<SymbolData>().DisplayText);
            m_Expiry.SetupLookUpEdit(m_ViewModel.Expiries, m_ViewModel.Expiries[0], (s, args) => Calculate());
            var state = m_ViewModel.State;
            m_Last.Value = (decimal)state.Last;
            m_AtTheMoneyStrike.Value = (decimal)state.AtTheMoneyStrike;
            m_StrikeIncrement.Value = (decimal)state.StrikeIncrement;
            m_Domestic.Value = (decimal)state.Domestic;
            m_Foreign.Value = (decimal)state.Foreign;
            m_Factor.Value = (decimal)state.Factor;
            Calculate();
        }

        private void Calculate()
        {
            if (m_ViewModel?.Symbol == null)
                return;
            var state = m_ViewModel.State;
            state.Last = (double)m_Last.Value;
            state.AtTheMoneyStrike = (double)m_AtTheMoneyStrike.Value;
            state.StrikeIncrement = (double)m_StrikeIncrement.Value;
            state.Domestic = (double)m_Domestic.Value;
            state.Foreign = (double)m_Foreign.Value;
            state.Factor = (double)m_Factor.Value;
            m_ViewModel.Expiry = (DateTime)m_Expiry.EditValue;
            m_ViewModel.Strategy = (Strategy)m_Strategy.EditValue;
            m_ViewModel.Calculate();
            m_Grid.DataSource = m_ViewModel.Table;
            if (m_ViewModel.Guide != null)
                m_ViewModel.Guide.Strategy = m_Strategy.GetEditValue<StrategyData>();
        }

        private void ShowGuide()
        {
            if (m_ViewModel.Guide != null)
                return;
            m_GuideView = new GuideView(m_ViewModel, m_Strategy.GetEditValue<StrategyData>(), LanguageService, StyleHelper.CommonStyle);
            m_ViewModel.Guide = m_GuideView.GuideViewModel;
            m_GuideView.Show(this);
        }
    }
}
