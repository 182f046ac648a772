/*
 * Turns a DevExpress GridView into a read-only, styled table and hooks four view events. These
 * events restyle cells, highlight the row under the mouse, replace the column-header menu with a
 * styled context menu strip, and draw a filled triangle in the row indicator. The constructor
 * calls ResetStyle, which stores grid, main-form and window styles read later by the handlers; a
 * null grid or main-form section falls back to a freshly reset default. Per-cell bold and colour
 * decisions are delegated to an IGridPainter, which is handed the current marked-row array before
 * each query.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.Utils.Drawing;
using DevExpress.Utils.Menu;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using DevExpress.XtraGrid.Views.Grid;
using DevExpress.XtraGrid.Views.Grid.ViewInfo;
using EvtaTro.Tools.Common.Services.Style;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EvtaTro.Tools.Common.UI.Data;
using HorzAlignment = DevExpress.Utils.HorzAlignment;

namespace EvtaTro.Tools.Common.UI.DevEx.Helpers
{
	public class GridHelper
	{
		/// <summary>
		/// Height in pixels that SetupGrid assigns to the column header panel.
		/// </summary>
		private const int HEADER_HEIGHT = 23; /* in pixels */

		protected readonly GridView m_Grid;
		/// <summary>
		/// Columns already given the caption appearance, so SetupCaptionGridColumn styles each
		/// column only once.
		/// </summary>
		private readonly IList<GridColumn> captionColumns = new List<GridColumn>();
		/// <summary>
		/// Created lazily on the first header right-click and reused, with its items rebuilt each
		/// time.
		/// </summary>
		private ContextMenuStrip m_filterContextMenu;
		private IGridPainter m_GridPainter = new DefaultGridPainter();
		/// <summary>
		/// Bold variants keyed by the base font's ToString text, so each distinct cell font creates
		/// one bold Font instead of a new one on every RowCellStyle call.
		/// </summary>
		private readonly Dictionary<string, Font> m_BoldFonts = new Dictionary<string, Font>();
		private GridStyle m_GridStyle;
		private bool m_HotTrackingEnabled;
		/// <summary>
		/// Starts empty, and the array is handed to the painter on every RowCellStyle.
		/// </summary>
		private int[] m_MarkedRows = new int[0];
		private MainFormStyle m_MainFormStyle;
		/// <summary>
		/// int.MinValue marks that no row is hot-tracked.
		/// </summary>
		private int m_HotTrackRow = int.MinValue;
		private IWindowStyle m_WindowStyle;

		public GridHelper(GridView grid, CommonStyle commonStyle)
		{
			m_Grid = grid;
			// Runs before the event hooks, so the handlers see a grid style and main-form style
			// even when commonStyle or its sections are null.
			ResetStyle(commonStyle);
			m_Grid.RowCellStyle += m_Grid_RowCellStyle;
			m_Grid.MouseMove += m_Grid_MouseMove;
			m_Grid.ShowGridMenu += m_Grid_ShowGridMenu;
			m_Grid.CustomDrawRowIndicator += mGrid_CustomDrawRowIndicator;
		}

		public GridHelper(GridView grid) : this(grid, null)
		{
		}

		public virtual void SetupGrid()
		{
			m_Grid.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder;
			m_Grid.FocusRectStyle = DrawFocusRectStyle.None;

			// Disable editing of grid
			m_Grid.OptionsBehavior.Editable = false;

			// Disable customization of grid
			m_Grid.OptionsCustomization.AllowColumnMoving = false;
			m_Grid.OptionsCustomization.AllowColumnResizing = false;
			m_Grid.OptionsCustomization.AllowFilter = false;
			m_Grid.OptionsCustomization.AllowGroup = false;
			m_Grid.OptionsCustomization.AllowQuickHideColumns = false;
			// Sorting starts off; the public EnableSorting() turns it back on.
			EnableSorting(false);

			// Disable grid appearance
			m_Grid.OptionsSelection.EnableAppearanceFocusedCell = false;
			m_Grid.OptionsSelection.EnableAppearanceFocusedRow = false;
			m_Grid.OptionsSelection.EnableAppearanceHideSelection = false;
			m_Grid.OptionsSelection.UseIndicatorForSelection = false;
			m_Grid.OptionsView.ShowGroupPanel = false;
			m_Grid.OptionsView.ShowIndicator = false;
			m_Grid.ColumnPanelRowHeight = HEADER_HEIGHT;

			// Enable cell lines
			m_Grid.OptionsView.ShowHorzLines = true;
			m_Grid.OptionsView.ShowVertLines = true;

			// Change cell lines color to black
			m_Grid.Appearance.VertLine.Options.UseBackColor = true;
			m_Grid.Appearance.VertLine.BackColor = Color.Black;
			m_Grid.Appearance.HorzLine.Options.UseBackColor = true;
			m_Grid.Appearance.HorzLine.BackColor = Color.Black;
		}

		public void EnableSorting()
		{
			EnableSorting(true);
		}

		public void SetupRegularGridColumn(GridColumn column)
		{
			column.AppearanceCell.Options.UseTextOptions = true;
			column.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Near;
		}

		public void SetupRegularGridColumn(GridColumn column, DoubleFormat format)
		{
			SetupRegularGridColumn(column);
			FormatHelper.SetColumnFormat(column, format);
		}

		public void SetupCellAlingnment(GridColumn column, HorzAlignment alignment)
		{
			column.AppearanceCell.TextOptions.HAlignment = alignment;
		}

		public void SetupCaptionGridColumn(GridColumn column)
		{
			// A repeated call returns here and leaves the column's appearance as it is.
			if (captionColumns.Contains(column))
			{
				return;
			}
			captionColumns.Add(column);

			column.AppearanceCell.Options.UseBackColor = true;
			// Reads m_GridStyle, so the look depends on the style in place when the column is
			// first set up; a later ResetStyle does not restyle it.
			column.AppearanceCell.BackColor = m_GridStyle.backColorCaptionColumn.ToCLRColor();
			column.AppearanceCell.Options.UseForeColor = true;
			column.AppearanceCell.Font = m_GridStyle.fontCaptionColumn.ToCLRFont();
			column.AppearanceCell.Options.UseFont = true;
			column.AppearanceCell.ForeColor = m_GridStyle.fontCaptionColumn.foreColor.ToCLRColor();
			column.AppearanceCell.Options.UseTextOptions = true;
			column.AppearanceCell.TextOptions.HAlignment = HorzAlignment.Near;
			return;
		}

		public void ResetStyle(CommonStyle commonStyle)
		{
			// When commonStyle is null the ?. chain yields null and GetGridStyle returns a reset
			// default; the same fallback applies to the main-form style.
			m_GridStyle = GetGridStyle(commonStyle?.styles.grid);
			m_MainFormStyle = GetMainFormStyle(commonStyle?.styles.mainForm);
			m_WindowStyle = ControlHelpers.GetWindowStyle(commonStyle?.styles.window);
		}

		public void SetupCaptionGridColumn(GridColumn column, DoubleFormat format)
		{
			SetupCaptionGridColumn(column);
			SetColumnFormating(column, format);
		}

		public void SetColumnFormating(GridColumn column, DoubleFormat format)
		{
			FormatHelper.SetColumnFormat(column, format);
		}

		public void FormatColCaption(GridColumn col, string caption)
		{
			col.Caption = caption;
			col.AppearanceHeader.Options.UseTextOptions = true;
			col.AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Near;
		}

		public void AutoSizeColumns()
		{
			// ColumnAutoWidth makes columns share the view's width; BestFitColumns and the
			// per-column BestFit then size them to their contents.
			m_Grid.OptionsView.ColumnAutoWidth = true;
			m_Grid.BestFitColumns();
			foreach (GridColumn item in m_Grid.Columns)
			{
				item.BestFit();
			}
		}

		public bool IsHotTrackingEnabled
		{
			get { return m_HotTrackingEnabled; }
			set { m_HotTrackingEnabled = value; }
		}

		public bool FocusedRowEnabled
		{
			set { m_Grid.OptionsSelection.EnableAppearanceFocusedRow = value; }
		}

		public int[] MarkedRows
		{
			set { m_MarkedRows = value; }
		}

		public IGridPainter Painter
		{
			get { return m_GridPainter; }
			set { m_GridPainter = value; }
		}

		public GridStyle GridStyle
		{
			get { return m_GridStyle; }
			set { m_GridStyle = value; }
		}

		private static GridStyle GetGridStyle(GridStyle baseGridStyle)
		{
			if (baseGridStyle == null)
			{
				var style = new GridStyle();
				style.Reset();
				return style;
			}

			return baseGridStyle;
		}

		private static MainFormStyle GetMainFormStyle(MainFormStyle baseMainFormStyle)
		{
			if (baseMainFormStyle == null)
			{
				var style = new MainFormStyle();
				style.Reset();
				return style;
			}

			return baseMainFormStyle;
		}

		/// <summary>
		/// Refreshes both the old and the new row so the highlight moves; moving from row 3 to row
		/// 4 redraws rows 3 and 4, and setting the same value redraws nothing.
		/// </summary>
		private int HotTrackRow
		{
			get { return m_HotTrackRow; }
			set
			{
				if (m_HotTrackRow != value)
				{
					int oldValue = m_HotTrackRow;

					m_HotTrackRow = value;
					m_Grid.RefreshRow(oldValue);
					m_Grid.RefreshRow(m_HotTrackRow);
				}
			}
		}

		private void m_Grid_RowCellStyle(object sender, RowCellStyleEventArgs e)
		{
			// Pushed on each call because the MarkedRows setter only stores the array here.
			m_GridPainter.MarkedRows = m_MarkedRows;
			if (m_GridPainter.ShouldCellBeBold(e.Column, e.RowHandle))
			{
				string key = e.Appearance.Font.ToString();
				if (!m_BoldFonts.ContainsKey(key))
					m_BoldFonts[key] = new Font(e.Appearance.Font, FontStyle.Bold);
				e.Appearance.Font = m_BoldFonts[key];
			}
			if (m_GridPainter.ShouldCellBeColored(e.Column, e.RowHandle))
			{
				e.Appearance.ForeColor = m_GridPainter.CellColor;
			}

			// Each configured colour is applied on its own: the top colour becomes BackColor, and
			// the bottom colour becomes BackColor2 with a vertical gradient.
			if (m_HotTrackingEnabled && e.RowHandle == HotTrackRow)
			{
				if (m_GridStyle.mouseOverHighlightColorTop != null)
				{
					e.Appearance.BackColor = m_GridStyle.mouseOverHighlightColorTop.ToCLRColor();
				}
				if (m_GridStyle.mouseOverHighlightColorBottom != null)
				{
					e.Appearance.BackColor2 = m_GridStyle.mouseOverHighlightColorBottom.ToCLRColor();
					e.Appearance.GradientMode = LinearGradientMode.Vertical;
				}
			}
		}

		private void m_Grid_MouseMove(object sender, MouseEventArgs e)
		{
			if (!m_HotTrackingEnabled)
			{
				return;
			}

			var hi = m_Grid.CalcHitInfo(new Point(e.X, e.Y));

			if (hi.InRowCell)
			{
				HotTrackRow = hi.RowHandle;
				return;
			}

			// Any point outside a row cell, such as the header or empty area, clears hot tracking
			// and redraws the previously highlighted row.
			HotTrackRow = int.MinValue;
		}

		private void m_Grid_ShowGridMenu(object sender, GridMenuEventArgs e)
		{
			var hi = m_Grid.CalcHitInfo(e.Point);
			// Only header-panel clicks are intercepted: the DevExpress menu is suppressed and its
			// items are copied into the styled strip. Each copy keeps its source DXMenuItem in Tag
			// so a click can be forwarded.
			if (hi.InColumnPanel && !hi.InRowCell)
			{
				e.Allow = false;
				if (e.Menu.Items.Count > 0)
				{
					if (m_filterContextMenu == null)
					{
						m_filterContextMenu = new PTGridContextMenuStrip(this);
						m_filterContextMenu.Closed += OnFilterMenuClosed;
					}

					// Attached only while the menu is open; OnFilterMenuClosed detaches it again.
					m_Grid.GridControl.ContextMenuStrip = m_filterContextMenu;
					m_filterContextMenu.Items.Clear();
					foreach (DXMenuItem item in e.Menu.Items)
					{
						var menuItem = new ToolStripMenuItem(item.Caption, item.Image, OnFilterMenuItemClick) { Enabled = item.Enabled, Tag = item };
						m_filterContextMenu.Items.Add(menuItem);
					}
					m_filterContextMenu.Show(m_Grid.GridControl, e.Point);
				}
			}
		}

		private void mGrid_CustomDrawRowIndicator(object sender, RowIndicatorCustomDrawEventArgs e)
		{
			if (e.Info.IsRowIndicator)
			{
				// A negative image index leaves the default indicator drawing in place.
				var useIndex = e.Info.ImageIndex;
				if (useIndex >= 0)
				{
					e.Handled = true;
					// The default indicator is painted first, and the triangle is drawn over it;
					// the image itself is never drawn, only its size is used.
					e.Painter.DrawObject(e.Info);
					var imageSize = (e.Info.ImageCollection as ImageList).Images[useIndex].PhysicalDimension;
					// Offsets centre the image box in the cell. With bounds 20x18 and an image of
					// 10x8, both offsets are 5, giving points (L+5,T+5), (L+5,B-5) and the apex
					// (R-5,T+10).
					var offsetX = (int)Math.Ceiling((e.Bounds.Width - imageSize.Width) / 2d);
					var offsetY = (int)Math.Ceiling((e.Bounds.Height - imageSize.Height) / 2d);
					var imagePoints = new Point[] { new Point(e.Bounds.Left + offsetX, e.Bounds.Top + offsetY), new Point(e.Bounds.Left + offsetX, e.Bounds.Bottom - offsetY), new Point(e.Bounds.Right - offsetX, e.Bounds.Top + (2 * offsetY)) };

					// The triangle takes the text colour of the window style's text box font.
					using (Brush brush = new SolidBrush(m_WindowStyle.textBoxFont.foreColor.ToColor()))
					{
						e.Cache.Paint.FillPolygon(e.Graphics, brush, imagePoints);
					}
				}
			}
		}

		private void OnFilterMenuClosed(object sender, EventArgs e)
		{
			// Detaching stops later right-clicks on the grid control from showing the stale filter
			// strip.
			m_Grid.GridControl.ContextMenuStrip = null;
		}

		/// <summary>
		/// Replays the click on the DXMenuItem stored in Tag, so the grid's own header-menu action
		/// runs.
		/// </summary>
		private void OnFilterMenuItemClick(object sender, EventArgs e)
		{
			((sender as ToolStripMenuItem).Tag as DXMenuItem).GenerateClickEvent();
		}

		private void EnableSorting(bool enable)
		{
			m_Grid.OptionsCustomization.AllowSort = enable;
		}

		/// <summary>
		/// Header menu strip that takes its style from the owning helper's main-form style. The
		/// style is read each time it is requested, so a ResetStyle on the helper carries over.
		/// </summary>
		private class PTGridContextMenuStrip : PTContextMenuStripBase
		{
			private readonly GridHelper m_gh;

			public PTGridContextMenuStrip(GridHelper gh)
			{
				m_gh = gh;
			}

			protected override IContextMenuStyle ContextMenuStyle
			{
				get { return GetMainFormStyle(m_gh.m_MainFormStyle); }
			}
		}
	}
}
