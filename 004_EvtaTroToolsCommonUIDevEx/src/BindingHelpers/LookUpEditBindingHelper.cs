/*
 * Binds arrays of lookup items to DevExpress LookUpEdit controls and reads the chosen item back.
 * Each setup method first detaches the caller's EditValueChanged handler. It then sets the data
 * source, value and display members and the selected value, runs FinishSetupLookUpEdit, and
 * reattaches the handler, so selecting a value in code does not call that handler.
 * FinishSetupLookUpEdit hides the header and footer, adds one display column when none exist, caps
 * the visible rows, blanks the null text and sizes the popup from the control. GetEditValue finds
 * the item whose Value equals the current EditValue.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraEditors.ViewInfo;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Drawing;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;

namespace EvtaTro.Tools.Common.UI.DevEx.BindingHelpers {
	public static class LookUpEditBindingHelper {
		/// <summary>
		/// Upper bound on visible drop-down rows; SetupDropDownRows uses the item count when it is
		/// smaller, so 3 items give 3 rows and 20 items give 8.
		/// </summary>
		private const int LOOK_UP_EDIT_ROWS_COUNT = 8;

		/// <summary>
		/// Sets the selection without calling the given handler; the finally block re-adds it even
		/// if the assignment throws, so afterwards the handler is subscribed whether or not it was
		/// before, and a null handler skips both steps.
		/// </summary>
		public static void ChangeEditValue<T>(LookUpEdit edit, LookUpEditItem<T> newValue, EventHandler editValueChangedHandler) {
			try {
				if (editValueChangedHandler != null) {
					edit.EditValueChanged -= editValueChangedHandler;
				}
				edit.EditValue = newValue.Value;
			} finally {
				if (editValueChangedHandler != null) {
					edit.EditValueChanged += editValueChangedHandler;
				}
			}
		}

		public static void SetupLookUpEdit<T>(this LookUpEdit edit, LookUpEditItem<T>[] dataSource, LookUpEditItem<T> selected, EventHandler editValueChangedHandler) {
			if (editValueChangedHandler != null) {
				edit.EditValueChanged -= editValueChangedHandler;
			}
			// Setting null first means the next assignment is always a change of data source, even
			// when the same array is passed again.
			edit.Properties.DataSource = null;
			edit.Properties.DataSource = dataSource;
			// Items are bound by property name: EditValue holds each item's Value and the shown
			// text comes from DisplayText.
			edit.Properties.ValueMember = "Value";
			edit.Properties.DisplayMember = "DisplayText";
			edit.EditValue = selected.Value;
			FinishSetupLookUpEdit(edit);
			if (editValueChangedHandler != null) {
				edit.EditValueChanged += editValueChangedHandler;
			}
		}

		public static void SetupSymbols(LookUpEdit edit, SymbolData[] dataSource, SymbolData selectedSymbol, EventHandler editValueChangedHandler) {
			edit.EditValueChanged -= editValueChangedHandler;
			edit.Properties.DataSource = dataSource;
			edit.Properties.ValueMember = "Value";
			edit.Properties.DisplayMember = "DisplayText";		
			// Converts selectedSymbol to LookUpEditItem<int> to read the integer Value the edit is
			// keyed on.
			edit.EditValue = ((LookUpEditItem<int>)selectedSymbol).Value;
			FinishSetupLookUpEdit(edit);
			edit.EditValueChanged += editValueChangedHandler;
		}

		public static void SetupTenorsLookUpEdit(LookUpEdit edit, TenorData[] dataSource, TenorData selectedTenor, EventHandler editValueChangedEventHandler) {
			edit.EditValueChanged -= editValueChangedEventHandler;		
			SetPropertiesForLookUpEdit( edit, dataSource, selectedTenor);
			edit.EditValueChanged += editValueChangedEventHandler;
		}

		public static void SetupTenorsLookUpDateEdit(LookUpDateEditControl edit, TenorData[] dataSource, TenorData selectedTenor,
			EventHandler<LookUpDateEventArgs> editValueChangedEventHandler) {
			// Passes no edit mode, so the control keeps its current EditMode.
			SetupTenorsLookUpDateEdit(edit, dataSource, selectedTenor, null, editValueChangedEventHandler);
		}

		/// <summary>
		/// Binds the tenor list to the inner LookUpEdit and puts the same selected date into the
		/// inner DateEdit, so both parts start on the selected tenor; EditMode changes only when
		/// editMode has a value.
		/// </summary>
		public static void SetupTenorsLookUpDateEdit(LookUpDateEditControl edit, TenorData[] dataSource, TenorData selectedTenor,
			LookUpDateEditMode? editMode, EventHandler<LookUpDateEventArgs> editValueChangedEventHandler) {
			edit.EditValueChanged -= editValueChangedEventHandler;
			SetPropertiesForLookUpEdit(edit.LookUpEdit, dataSource, selectedTenor);
			edit.DateEdit.EditValue = ((LookUpEditItem<DateTime>)selectedTenor).Value;
			if (editMode.HasValue) {
				edit.EditMode = editMode.Value;
			}
			edit.EditValueChanged += editValueChangedEventHandler;
		}

		/// <summary>
		/// Shared by both tenor setups; it does not touch event handlers, so callers must detach
		/// theirs before calling it.
		/// </summary>
		private static void SetPropertiesForLookUpEdit(LookUpEdit edit, TenorData[] dataSource, TenorData selectedTenor) {
			edit.Properties.DataSource = null;
			edit.Properties.DataSource = dataSource;
			edit.Properties.ValueMember = "Value";
			edit.Properties.DisplayMember = "DisplayText";
			edit.EditValue = ((LookUpEditItem<DateTime>)selectedTenor).Value;
			FinishSetupLookUpEdit(edit);
		}

		public static void SetupStrikesLookUpEdit(LookUpEdit edit, StrikeData[] dataSource, StrikeData selectedStrike, EventHandler editValueChangedEventHandler) {
			SetupStrikesLookUpEdit(edit, dataSource, selectedStrike, editValueChangedEventHandler, DoubleFormat.Default);
		}

		/// <summary>
		/// Strikes are keyed by Index: the list shows each item's Value while EditValue holds its
		/// Index, so selectedStrike.Index picks the row. A non-default format is applied before
		/// binding; DoubleFormat.Default leaves the current format as is.
		/// </summary>
		public static void SetupStrikesLookUpEdit(LookUpEdit edit, StrikeData[] dataSource, StrikeData selectedStrike, EventHandler editValueChangedEventHandler, DoubleFormat format) {
			edit.EditValueChanged -= editValueChangedEventHandler;

			if (format != DoubleFormat.Default) {
				FormatHelper.SetLookUpEditFormat(edit, format);
			}

			edit.Properties.DataSource = null;
			edit.Properties.DataSource = dataSource;
			edit.Properties.DisplayMember = "Value";
			edit.Properties.ValueMember = "Index";
			edit.EditValue = selectedStrike.Index;
			FinishSetupLookUpEdit(edit);
			edit.EditValueChanged += editValueChangedEventHandler;
		}

		/// <typeparam name="TData">Either SymbolData, TenorData, StrikeData, or TradeData</typeparam>
		public static TData GetEditValue<TData>(this LookUpEdit edit) where TData : ILookUpEditData {
			// Returns default when nothing is selected; otherwise DataSource must be an array of
			// TData, and SingleOrDefault throws if two items share the selected Value.
			if (edit.EditValue == null)
				return default(TData);
			return ((TData[]) edit.Properties.DataSource).Where(data => data.Value.Equals(edit.EditValue)).SingleOrDefault();
		}

		/// <summary>
		/// Expects DataSource to be a List&lt;TData&gt; and returns the first item whose Value
		/// equals SelectedValue, or default when nothing is selected or nothing matches.
		/// </summary>
		public static TData GetEditValue<TData>(ListBoxControl edit) where TData : ILookUpEditData {
			TData result = default(TData);
			if (edit.SelectedValue != null) {
				foreach (TData data in (System.Collections.Generic.List<TData>)edit.DataSource) {
					if (data.Value.Equals(edit.SelectedValue)) {
						result = data;
						break;
					}
				}
			}
			return result;
		}

		/// <summary>
		/// SetupDropDownColumns reads DisplayMember and SetupDropDownRows reads DataSource, so both
		/// must be set before this runs.
		/// </summary>
		public static void FinishSetupLookUpEdit(RepositoryItemLookUpEdit edit) {
			edit.ShowHeader = false;
			edit.ShowFooter = false;
			SetupDropDownColumns(edit);
			SetupDropDownRows(edit);
			// An empty null text shows a blank editor when EditValue matches no item.
			edit.NullText = string.Empty;
		}

		public static void FinishSetupLookUpEdit(LookUpEdit edit) {
			FinishSetupLookUpEdit(edit.Properties);
			// The popup size comes from the control's size at call time. For example, a 120 x 20
			// control gets a popup at least 100 x 20.
			AdjustPopupFormMinSize(edit.Properties, edit.Width, edit.Height);
		}

		public static void FinishSetupComboEdit(RepositoryItemComboBox edit) {
			edit.NullText = string.Empty;
		}

		public static void FinishSetupComboEdit(ComboBoxEdit edit) {
			FinishSetupComboEdit(edit.Properties);
			AdjustPopupFormMinSize(edit.Properties, edit.Width, edit.Height);
		}

		public static void AdjustPopupFormMinSize(RepositoryItemPopupBase edit, int width, int height) {
			edit.PopupFormMinSize = new Size(width - 20, height);;
		}

		private static void SetupDropDownColumns(RepositoryItemLookUpEdit edit) {
			// Existing columns are kept, so rebinding does not add a second column or replace
			// columns set elsewhere.
			if (edit.Columns.Count > 0) {
				return;
			}
			if (string.IsNullOrEmpty(edit.DisplayMember)) {
				return;
			}
			LookUpColumnInfo column = new LookUpColumnInfo(edit.DisplayMember) { Alignment = HorzAlignment.Near };
			edit.Columns.Add(column);
		}

		private static void SetupDropDownRows(RepositoryItemLookUpEdit edit) {
			if (edit.DataSource == null) {
				return;
			}
			// DataSource must implement IList, which arrays and lists do; an empty source sets
			// zero rows.
			int recordCount = ((System.Collections.IList)edit.DataSource).Count;
			if (recordCount > LOOK_UP_EDIT_ROWS_COUNT) {
				recordCount = LOOK_UP_EDIT_ROWS_COUNT;
			}
			edit.DropDownRows = recordCount;
		}
	}
}
