using System;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraGrid.Columns;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.DevEx.BindingHelpers;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using EvtaTro.Tools.Common.Utilities.Extensions;

namespace EvtaTro.Tools.MarginCalculator.UI.DevEx
{
    /// <summary>
    /// The margin calculator: an order for an account, and the account's margin figures after
    /// selling it and after buying it. Execute sends the order.
    /// </summary>
    public class MarginCalculatorUserControl : EvtaTroToolsUserControl
    {
        private readonly FieldsPanel m_Inputs = new FieldsPanel();
        private readonly PTDevxLookUpEdit m_Account, m_Symbol, m_Type, m_BuySell, m_Expiry;
        private readonly SpinEdit m_Strike, m_Quantity;
        private readonly PTGridControl m_Grid = new PTGridControl { Dock = DockStyle.Fill };
        private readonly PTToolGridView m_View = new PTToolGridView();
        private readonly GridHelper m_GridHelper;
        private MarginCalculatorViewModel m_ViewModel;

        public MarginCalculatorUserControl(ILanguageService languageService) : base(languageService)
        {
            m_Account = m_Inputs.Add("label.account.titlecase", new PTDevxLookUpEdit(), 90);
            m_Symbol = m_Inputs.Add("lbl.symbol.titlecase", new PTDevxLookUpEdit(), 90);
            m_Type = m_Inputs.Add("col.type", new PTDevxLookUpEdit(), 70);
            m_BuySell = m_Inputs.Add("label.bs.titlecase", new PTDevxLookUpEdit(), 60);
            m_Expiry = m_Inputs.Add("lbl.expiry", new PTDevxLookUpEdit(), 90);
            m_Strike = m_Inputs.AddSpin("lbl.strike", 5, 80);
            m_Quantity = m_Inputs.AddSpin("col.quantity", 0, 60);
            m_Inputs.NewRow();
            m_Inputs.AddButton("label.calculate.titlecase", (sender, e) => Calculate());
            m_Inputs.AddButton("label.execute.titlecase", (sender, e) => { Read(); OnExecuteClick(); });
            m_Grid.MainView = m_View;
            foreach (var field in new[] { "Item", "Sell", "Buy" })
                m_View.Columns.Add(new GridColumn { FieldName = field, Visible = true });
            m_GridHelper = new GridHelper(m_View);
            Controls.Add(m_Grid);
            Controls.Add(m_Inputs);
            Size = new System.Drawing.Size(690, 370);
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            m_ViewModel = new MarginCalculatorViewModel(EvtaTroTraderService, LanguageService);
            OnViewModelCreated(m_ViewModel);
            m_GridHelper.SetupGrid();
            m_GridHelper.SetupCaptionGridColumn(m_View.Columns[0]);
            m_GridHelper.SetupRegularGridColumn(m_View.Columns[1], DoubleFormat.TWO_DECIMAL);
            m_GridHelper.SetupRegularGridColumn(m_View.Columns[2], DoubleFormat.TWO_DECIMAL);
            UpdateOnCultureChange();
            if (m_ViewModel.Accounts.Length > 0)
                m_Account.SetupLookUpEdit(m_ViewModel.Accounts, m_ViewModel.Accounts[0], null);
            var types = TypeData.Items(LanguageService, Types.Call, Types.Put, Types.Cash, Types.Forward);
            m_Type.SetupLookUpEdit(types, types[0], null);
            var sides = TypeData.BuySellItems(LanguageService);
            m_BuySell.SetupLookUpEdit(sides, sides[0], null);
            m_Quantity.Value = 1;
            if (m_ViewModel.Symbols.Length > 0)
            {
                m_Symbol.SetupLookUpEdit(m_ViewModel.Symbols, m_ViewModel.Symbols[0], SymbolChanged);
                SymbolChanged(this, EventArgs.Empty);
            }
            m_Grid.DataSource = m_ViewModel.Rows;
            OnLoaded();
        }

        protected override void ResetStyle()
        {
            m_GridHelper.ResetStyle(GetStyle<CommonStyle>());
        }

        protected override void UpdateOnCultureChange()
        {
            m_Inputs.UpdateCaptions(LanguageService);
            m_View.Columns[1].Caption = LanguageService.GetString("lbl.order.sell");
            m_View.Columns[2].Caption = LanguageService.GetString("lbl.order.buy");
            m_View.Columns[0].Caption = string.Empty;
        }

        /// <summary>The symbol's expiries and its mid price as strike.</summary>
        private void SymbolChanged(object sender, EventArgs e)
        {
            var prices = EvtaTroTraderService.GetCurrentPrice(m_Symbol.GetEditValue<SymbolData>().DisplayText);
            var expiries = prices.GetExpiries(EvtaTroTraderService.GetServerTime());
            if (expiries.Length > 0)
                m_Expiry.SetupLookUpEdit(expiries, expiries[0], null);
            m_Strike.Value = (decimal)Math.Round(prices.Prices.get_PriceData(FxBPricesInterfaces.PriceValueTypes.Mid), prices.Symbol.DecimalPlaces - 2);
        }

        private void Read()
        {
            var order = m_ViewModel.Order;
            order.PersonNumber = (string)m_Account.EditValue;
            order.Symbol = m_Symbol.GetEditValue<SymbolData>()?.DisplayText;
            order.Type = (Types)m_Type.EditValue;
            order.BuySell = (BuySell)m_BuySell.EditValue;
            order.Expiry = (DateTime?)m_Expiry.EditValue ?? DateTime.MinValue;
            order.Strike = (double)m_Strike.Value;
            order.Quantity = (int)m_Quantity.Value;
        }

        private void Calculate()
        {
            Read();
            m_ViewModel.Calculate();
            m_Grid.DataSource = m_ViewModel.Rows;
        }
    }
}
