using System;
using System.Data;
using System.Drawing;
using DevExpress.XtraEditors;
using DevExpress.XtraGrid;
using DevExpress.XtraGrid.Views.Grid;
using EvtaTro.Tools.Common.Services.Common;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Style;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.DevEx.BindingHelpers;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using Xunit;

// Under Mono, test classes started at once have failed to resolve xunit's Assert, and WinForms controls are driven
// here: the tests run one after the other.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace EvtaTro.Tests
{
    public class CommonUIDevExTests
    {
        [Fact]
        public void StyleHelperStylesEveryControlOfTheTree()
        {
            var style = new CommonStyle();
            style.Reset();
            style.styles.window.backColor = new XmlColor(255, 10, 20, 30);
            style.styles.window.textBoxBackColor = new XmlColor(255, 200, 210, 220);
            style.styles.grid.fontRow.foreColor = new XmlColor(255, 90, 0, 0);
            style.styles.grid.fontRow.size = 20;
            var service = new StyleService("unused");
            service.SetXMLOverride(XmlHelper.GetXmlFor(style));

            var control = new XtraUserControl();
            var panel = new PanelControl();
            var label = new LabelControl();
            var grid = new GridControl();
            var view = new GridView(grid);
            grid.MainView = view;
            var textEdit = new TextEdit();
            panel.Controls.Add(label);
            control.Controls.AddRange(new System.Windows.Forms.Control[] { panel, grid, textEdit });

            new StyleHelper(service).ApplyStyles(control);

            var windowBack = Color.FromArgb(255, 10, 20, 30);
            Assert.Equal(windowBack, control.BackColor);
            Assert.Equal(windowBack, ((StyleController)label.StyleController).Appearance.BackColor);
            Assert.Equal(windowBack, grid.BackColor);
            Assert.Equal(Color.FromArgb(255, 90, 0, 0), view.Appearance.Row.ForeColor);
            // Grid fonts are capped at the tools' maximum size (8.25 pt by default).
            Assert.Equal(8.25f, view.Appearance.Row.Font.SizeInPoints);
            Assert.Equal(Color.FromArgb(255, 200, 210, 220), ((StyleController)textEdit.StyleController).Appearance.BackColor);
        }

        [Fact]
        public void GridHelperShowsATablesRowsReadOnly()
        {
            var table = new DataTable();
            table.Columns.Add("Strike", typeof(double));
            table.Columns.Add("Symbol", typeof(string));
            table.Rows.Add(1.23456, "EUR/USD");
            table.Rows.Add(2.5, "USD/JPY");
            var grid = new PTGridControl();
            var view = new PTToolGridView(grid);
            grid.MainView = view;
            grid.DataSource = table;

            var helper = new GridHelper(view);
            helper.SetupGrid();
            helper.SetupRegularGridColumn(view.Columns["Strike"], DoubleFormat.FOUR_DECIMAL);

            Assert.Equal(2, view.RowCount);
            Assert.Equal(1.2346.ToString("n4"), view.GetRowCellDisplayText(0, "Strike"));
            Assert.Equal("USD/JPY", view.GetRowCellDisplayText(1, "Symbol"));
            Assert.False(view.OptionsBehavior.Editable);
            Assert.False(view.OptionsCustomization.AllowFilter);
        }

        [Fact]
        public void LookUpEditBindingHelperBindsItemsAndReadsTheSelectionBack()
        {
            var edit = new PTDevxLookUpEdit();
            var symbols = new[] { new SymbolData("EUR/USD", 1), new SymbolData("USD/JPY", 2) };
            int changes = 0;
            EventHandler changed = (sender, e) => changes++;

            edit.SetupLookUpEdit(symbols, symbols[1], changed);

            Assert.Equal(0, changes);
            Assert.Equal("USD/JPY", edit.Text);
            Assert.Same(symbols[1], edit.GetEditValue<SymbolData>());
            edit.EditValue = 1;
            Assert.Equal(1, changes);
            Assert.Same(symbols[0], edit.GetEditValue<SymbolData>());

            // Strikes are held by their index, so two equal strikes stay apart.
            var strikes = new[] { new StrikeData(0, 1.25), new StrikeData(1, 1.25) };
            LookUpEditBindingHelper.SetupStrikesLookUpEdit(edit, strikes, strikes[1], changed, DoubleFormat.FOUR_DECIMAL);

            Assert.Equal(1.25.ToString("n4"), edit.Text);
            Assert.Same(strikes[1], edit.GetEditValue<StrikeData>());
        }

        [Fact]
        public void DateEditRefusesADateBeforeTheServersToday()
        {
            var dateEdit = new DateEditControl { AllowOldDatesToBeSelected = false };
            var server = new TestTraderService { ServerTime = new DateTime(2030, 1, 10, 12, 0, 0) };
            dateEdit.EvtaTroTraderService = server;

            dateEdit.DateEdit.EditValue = new DateTime(2030, 1, 9);
            Assert.Equal(server.ServerTime, dateEdit.DateEdit.EditValue);

            dateEdit.DateEdit.EditValue = new DateTime(2030, 1, 10);
            Assert.Equal(new DateTime(2030, 1, 10), dateEdit.DateEdit.EditValue);
        }
    }
}
