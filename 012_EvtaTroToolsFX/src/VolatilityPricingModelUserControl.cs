using System;
using System.Linq;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Drawing;
using DevExpress.XtraGrid.Columns;
using EvtaTro.Tools.Common.Services.Language;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.DevEx.BindingHelpers;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;

namespace EvtaTro.Tools.VolatilityPricingModel.UI.DevEx
{
    /// <summary>
    /// The volatility pricing model: a symbol's volatility smile for an expiry, drawn and listed
    /// by strike.
    /// </summary>
    public class VolatilityPricingModelUserControl : EvtaTroToolsUserControl
    {
        private static readonly string[] Fields = { "Strike", "Volatility", "Call", "Put", "Delta" };
        private static readonly string[] CaptionKeys = { "lbl.strike", "label.volatility.titlecase", "lbl.order.type.call", "lbl.order.type.put", "col.delta" };
        private readonly FieldsPanel m_Inputs = new FieldsPanel();
        private readonly PTDevxLookUpEdit m_Symbol, m_Expiry;
        private readonly SmileChart m_Chart = new SmileChart { Dock = DockStyle.Top, Height = 260 };
        private readonly PTGridControl m_Grid = new PTGridControl { Dock = DockStyle.Fill };
        private readonly PTToolGridView m_View = new PTToolGridView();
        private readonly GridHelper m_GridHelper;
        private VolatilityPricingModelViewModel m_ViewModel;

        public VolatilityPricingModelUserControl(ILanguageService languageService) : base(languageService)
        {
            m_Symbol = m_Inputs.Add("lbl.symbol.titlecase", new PTDevxLookUpEdit(), 100);
            m_Expiry = m_Inputs.Add("lbl.expiry", new PTDevxLookUpEdit(), 100);
            m_Grid.MainView = m_View;
            foreach (var field in Fields)
                m_View.Columns.Add(new GridColumn { FieldName = field, Visible = true });
            m_GridHelper = new GridHelper(m_View);
            Controls.Add(m_Grid);
            Controls.Add(m_Chart);
            Controls.Add(m_Inputs);
            Size = new System.Drawing.Size(810, 600);
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            m_ViewModel = new VolatilityPricingModelViewModel(EvtaTroTraderService);
            m_GridHelper.SetupGrid();
            foreach (GridColumn column in m_View.Columns)
                m_GridHelper.SetupRegularGridColumn(column, DoubleFormat.FOUR_DECIMAL);
            UpdateOnCultureChange();
            if (m_ViewModel.Symbols.Length > 0)
            {
                m_Symbol.SetupLookUpEdit(m_ViewModel.Symbols, m_ViewModel.Symbols[0], SymbolChanged);
                SymbolChanged(this, EventArgs.Empty);
            }
            OnLoaded();
        }

        protected override void ResetStyle()
        {
            m_GridHelper.ResetStyle(GetStyle<CommonStyle>());
        }

        protected override void UpdateOnCultureChange()
        {
            m_Inputs.UpdateCaptions(LanguageService);
            for (int i = 0; i < Fields.Length; i++)
                m_View.Columns[i].Caption = LanguageService.GetString(CaptionKeys[i]);
        }

        private void SymbolChanged(object sender, EventArgs e)
        {
            m_ViewModel.SelectSymbol(m_Symbol.GetEditValue<SymbolData>().DisplayText);
            m_Expiry.SetupLookUpEdit(m_ViewModel.Expiries, m_ViewModel.Expiries[0], ExpiryChanged);
            ExpiryChanged(sender, e);
        }

        private void ExpiryChanged(object sender, EventArgs e)
        {
            m_ViewModel.Expiry = (DateTime)m_Expiry.EditValue;
            m_ViewModel.Calculate();
            m_Grid.DataSource = m_ViewModel.Points;
            m_Chart.Points = m_ViewModel.Points;
        }
    }

    /// <summary>
    /// The smile as a line of volatility (percent, up) over strike (across), scaled to its range.
    /// </summary>
    public class SmileChart : Control
    {
        private List<SmilePoint> m_Points = new List<SmilePoint>();

        public SmileChart()
        {
            SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true);
            BackColor = Color.White;
        }

        public List<SmilePoint> Points
        {
            set
            {
                m_Points = value;
                Invalidate();
            }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var plot = new Rectangle(50, 10, Width - 70, Height - 40);
            if (m_Points.Count < 2 || plot.Width <= 0 || plot.Height <= 0)
                return;
            double x0 = m_Points.Min(p => p.Strike), x1 = m_Points.Max(p => p.Strike);
            double y0 = Math.Floor(m_Points.Min(p => p.Volatility) * 100) / 100, y1 = Math.Ceiling(m_Points.Max(p => p.Volatility) * 100) / 100 + 0.005;
            Func<SmilePoint, PointF> at = p => new PointF(plot.Left + (float)((p.Strike - x0) / (x1 - x0) * plot.Width), plot.Bottom - (float)((p.Volatility - y0) / (y1 - y0) * plot.Height));
            var g = e.Graphics;
            g.DrawRectangle(Pens.Gray, plot);
            using (var pen = new Pen(Color.Blue, 2))
                g.DrawLines(pen, m_Points.Select(at).ToArray());
            g.DrawString((y1 * 100).ToString("N1") + "%", Font, Brushes.Black, 2, plot.Top);
            g.DrawString((y0 * 100).ToString("N1") + "%", Font, Brushes.Black, 2, plot.Bottom - Font.Height);
            g.DrawString(x0.ToString("G6"), Font, Brushes.Black, plot.Left, plot.Bottom + 4);
            var right = x1.ToString("G6");
            g.DrawString(right, Font, Brushes.Black, plot.Right - g.MeasureString(right, Font).Width, plot.Bottom + 4);
        }
    }
}
