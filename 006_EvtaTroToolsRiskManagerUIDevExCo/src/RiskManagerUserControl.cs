using System;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EvtaTro.Tools.RiskManager.UI.DevEx.Controls;
using EvtaTro.Tools.RiskManager.View.ViewModel;

namespace EvtaTro.Tools.RiskManager.UI.DevEx
{
    /// <summary>
    /// The risk manager: the chosen account's open positions with their greeks and total, and
    /// below them the simulated positions with their total and the total of both. Execute sends
    /// the simulated positions as orders.
    /// </summary>
    public class RiskManagerUserControl : EvtaTroToolsUserControl
    {
        private readonly AccountSelectorControl m_AccountSelector = new AccountSelectorControl { Location = new Point(4, 5), Size = new Size(260, 21) };
        private readonly SimpleButton m_AddButton = new SimpleButton { Location = new Point(280, 4), Size = new Size(90, 23) };
        private readonly SimpleButton m_ExecuteButton = new SimpleButton { Location = new Point(376, 4), Size = new Size(90, 23) };
        private readonly RiskManagerGrid m_ActualGrid = new RiskManagerGrid { Dock = DockStyle.Fill };
        private readonly EditableRiskManagerGrid m_SimulatedGrid = new EditableRiskManagerGrid { Dock = DockStyle.Bottom, Height = 210 };
        private RiskManagerViewModel m_ViewModel;

        public RiskManagerUserControl(ILanguageService languageService) : base(languageService)
        {
            var top = new PanelControl { Dock = DockStyle.Top, Height = 31 };
            top.Controls.AddRange(new Control[] { m_AccountSelector, m_AddButton, m_ExecuteButton });
            Controls.AddRange(new Control[] { m_ActualGrid, new Splitter { Dock = DockStyle.Bottom }, m_SimulatedGrid, top });
            Size = new Size(1000, 530);
            m_AddButton.Click += (sender, e) => Update(m_ViewModel.AddSimulated);
            m_ExecuteButton.Click += (sender, e) => OnExecuteClick();
            m_SimulatedGrid.CellValueChanged += (sender, e) => BeginInvoke(new Action(() => Update(m_ViewModel.Recalculate)));
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            m_ViewModel = new RiskManagerViewModel(EvtaTroTraderService, LanguageService);
            OnViewModelCreated(m_ViewModel);
            foreach (var grid in new[] { m_ActualGrid, m_SimulatedGrid })
            {
                grid.LanguageService = LanguageService;
                grid.PositionsTableInfoProvider = m_ViewModel;
            }
            m_ActualGrid.Setup();
            m_SimulatedGrid.Setup();
            UpdateOnCultureChange();
            var offices = m_ViewModel.Offices;
            if (offices.Length > 0)
            {
                m_AccountSelector.SetupOffices(offices, offices[0], OfficeChanged);
                OfficeChanged(this, EventArgs.Empty);
            }
            else
            {
                Update(() => m_ViewModel.LoadAccount(null));
            }
            OnLoaded();
        }

        protected override void ResetStyle()
        {
            m_ActualGrid.ResetStyle(GetStyle<CommonStyle>());
            m_SimulatedGrid.ResetStyle(GetStyle<CommonStyle>());
        }

        protected override void UpdateOnCultureChange()
        {
            m_AddButton.Text = LanguageService.GetString("label.add.titlecase");
            m_ExecuteButton.Text = LanguageService.GetString("label.execute.titlecase");
            m_ActualGrid.TotalCaptions = m_SimulatedGrid.TotalCaptions = new[]
            {
                LanguageService.GetString("label.total.titlecase"),
                LanguageService.GetString("label.simulated.titlecase"),
                LanguageService.GetString("label.combined.titlecase")
            };
        }

        private void OfficeChanged(object sender, EventArgs e)
        {
            var customers = m_ViewModel.GetCustomers(m_AccountSelector.OfficeEditValue);
            m_AccountSelector.SetupCustomers(customers, customers[0], CustomerChanged);
            CustomerChanged(sender, e);
        }

        private void CustomerChanged(object sender, EventArgs e)
        {
            Update(() => m_ViewModel.LoadAccount(m_AccountSelector.CustomerEditValue.ToString()));
        }

        /// <summary>Runs a change of the view model and shows its tables.</summary>
        private void Update(Action change)
        {
            change();
            m_ActualGrid.DataSource = m_ViewModel.ActualView;
            m_SimulatedGrid.DataSource = m_ViewModel.SimulatedView;
        }
    }
}
