/*
 * Filter combo box repository item that registers itself under its own name with
 * PopupContainerEditViewInfo and a button painter. The static constructor does the registration
 * the first time the type is used. CreateEditor builds a PTDevxFilterComboBox whose EditValue
 * starts as the item's FilterValues, and Assign copies the style helper, scrollbar style and
 * window style from another item of this type.
 */
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Registrator;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraEditors.ViewInfo;
using DevExpress.XtraEditors.Drawing;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using DevExpress.XtraGrid.Views.Base.CheckedColumnFilterPopup;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.Common.UI.DevEx.Repositories {
	public class PTDevxRepositoryItemFilterComboBox : RepositoryItemFilterComboBox {

		internal const string EditorName = "PTDevxFilterComboBox";
		static PTDevxRepositoryItemFilterComboBox() {
			RegisterEditor();
		}

		public PTDevxRepositoryItemFilterComboBox() {
		}

		public override string EditorTypeName {
			get {
				return EditorName;
			}
		}

		public static void RegisterEditor() {
			EditorRegistrationInfo.Default.Editors.Add(new EditorClassInfo(EditorName, typeof(PTDevxFilterComboBox), typeof(PTDevxRepositoryItemFilterComboBox), typeof(PopupContainerEditViewInfo), new ButtonEditPainter(), true));
		}

		public override BaseEdit CreateEditor() {
			// The editor's starting value is read from FilterValues when the editor is created,
			// not later.
			return new PTDevxFilterComboBox() { EditValue = base.FilterValues };
		}

		public StyleHelper StyleHelper { get; internal set; }
		public IScrollBarStyle ScrollBarStyle { get; set; }
		public IWindowStyle WindowStyle { get; set; }

		public override void Assign(RepositoryItem item) {
			BeginUpdate();
			try {
				base.Assign(item);
				PTDevxRepositoryItemFilterComboBox source = item as PTDevxRepositoryItemFilterComboBox;
				// Items of other types get only base settings copied.
				if (source != null) {
					this.StyleHelper = source.StyleHelper;
					this.ScrollBarStyle = source.ScrollBarStyle;
					this.WindowStyle = source.WindowStyle;
				}
			}
			finally {
				EndUpdate();
			}
		}
	}
}
