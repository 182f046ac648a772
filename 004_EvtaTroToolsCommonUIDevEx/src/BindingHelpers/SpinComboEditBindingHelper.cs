/*
 * Binds price lists to the lookup part of a spin lookup control and risk lists to the combo part
 * of a spin combo control. During setup the caller's EditValueChanged handler is detached and then
 * reattached, so selecting in code does not call it. Combo items are filled through
 * PopulateComboEditItems, which batches changes between BeginUpdate and EndUpdate, and
 * GetEditValue reads the chosen price back through LookUpEditBindingHelper.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Repository;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;

namespace EvtaTro.Tools.Common.UI.DevEx.BindingHelpers {
	public static class SpinComboEditBindingHelper {
		public static void SetupSpinLookUpEditPrice(SpinLookUpEditControl spinLookUpEditControl, PriceData[] prices,
			PriceData selectedPrice, EventHandler editValueChangedEventHandler, DoubleFormat doubleFormat) {
			LookUpEdit lookUpEdit = spinLookUpEditControl.LookUpEdit;
			// The format is applied for every value, including DoubleFormat.Default.
			FormatHelper.SetLookUpEditFormat(lookUpEdit, doubleFormat);
			lookUpEdit.EditValueChanged -= editValueChangedEventHandler;
			lookUpEdit.Properties.DataSource = null;
			lookUpEdit.Properties.DataSource = prices;
			// Prices are keyed by Index like strikes: the list shows Value and EditValue holds
			// Index.
			lookUpEdit.Properties.DisplayMember = "Value";
			lookUpEdit.Properties.ValueMember = "Index";
			lookUpEdit.EditValue = selectedPrice.Index;
			LookUpEditBindingHelper.FinishSetupLookUpEdit(lookUpEdit);
			lookUpEdit.EditValueChanged += editValueChangedEventHandler;
		}

		public static void SetupSpinComboEditRisk(SpinComboEditControl spinComboEditControl, List<RiskData> risks, RiskData selectedRisk, EventHandler editValueChangedEventHandler) {
			ComboBoxEdit comboBoxEdit = spinComboEditControl.ComboEdit;
			comboBoxEdit.EditValueChanged -= editValueChangedEventHandler;
			PopulateComboEditItems(comboBoxEdit.Properties.Items, risks);
			comboBoxEdit.EditValue = selectedRisk.Value;
			// SelectedIndex comes from the risk's Index, which has to match its position in the
			// items just added.
			comboBoxEdit.SelectedIndex = selectedRisk.Index;
			LookUpEditBindingHelper.FinishSetupComboEdit(comboBoxEdit);
			comboBoxEdit.Properties.AutoComplete = false;
			// Buffered mode raises EditValueChanged after a delay instead of at once on each
			// change.
			comboBoxEdit.Properties.EditValueChangedFiringMode = EditValueChangedFiringMode.Buffered;
			comboBoxEdit.EditValueChanged += editValueChangedEventHandler;
		}

		public static void PopulateComboEditItems(ComboBoxItemCollection items, ICollection data) {
			PopulateComboEditItems(items, data, true);
		}

		public static void PopulateComboEditItems(ComboBoxItemCollection items, ICollection data, bool clearDataFirst) {
			// Null or empty data leaves the existing items untouched, even when clearDataFirst is
			// true.
			if (data == null || data.Count <= 0)
				return;
			items.BeginUpdate();
			try {
				lock (items.SyncRoot) {
					if (clearDataFirst) {
						items.Clear();
					}
					items.AddRange(data);
				}
			}
			finally {
				// EndUpdate runs even if AddRange throws, so the collection does not stay in
				// update mode.
				items.EndUpdate();
			}
		}

		public static TData GetEditValue<TData>(SpinLookUpEditControl control) where TData : ILookUpEditData {
			return LookUpEditBindingHelper.GetEditValue<TData>(control.LookUpEdit);
		}
	}
}
