/*
 * Lookup edit repository item that registers itself under its own name, tying it to
 * PTDevxLookUpEdit, LookUpEditViewInfo and a button painter, the first time the type is used. It
 * carries a WindowStyle that Assign copies from another item of the same type.
 */
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Registrator;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraEditors.ViewInfo;
using DevExpress.XtraEditors.Drawing;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.Common.UI.DevEx.Repositories {
	public class PTDevxRepositoryItemLookUpEdit : RepositoryItemLookUpEdit {

		internal const string EditorName = "PTDevxLookUpEdit";
		static PTDevxRepositoryItemLookUpEdit() {
			RegisterEditor();
		}

		public PTDevxRepositoryItemLookUpEdit() {
		}

		/// <summary>
		/// Must match the name registered in RegisterEditor so DevExpress pairs this item with its
		/// editor.
		/// </summary>
		public override string EditorTypeName {
			get {
				return EditorName;
			}
		}

		public IWindowStyle WindowStyle { get; set; }
		public static void RegisterEditor() {
			EditorRegistrationInfo.Default.Editors.Add(new EditorClassInfo(EditorName, typeof(PTDevxLookUpEdit), typeof(PTDevxRepositoryItemLookUpEdit), typeof(LookUpEditViewInfo), new ButtonEditPainter(), true));
		}

		public override void Assign(RepositoryItem item) {
			BeginUpdate();
			try {
				base.Assign(item);
				PTDevxRepositoryItemLookUpEdit source;
				// Items of other types get only base settings copied, and this item's WindowStyle
				// is left as it was.
				if ((source = item as PTDevxRepositoryItemLookUpEdit) != null) {
					this.WindowStyle = source.WindowStyle;
				}
			}
			finally {
				EndUpdate();
			}
		}


	}
}
