/*
 * Combo box repository item that registers itself under its own editor name, tying it to
 * PTDevxComboBoxEdit, ComboBoxViewInfo and a button painter. The static constructor does the
 * registration the first time the type is used. It stores its own EditValueChangedFiringMode, and
 * Assign copies that value, the style helper and the scrollbar style from another item of this
 * type.
 */
using DevExpress.Utils.Drawing;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using DevExpress.XtraEditors.Drawing;
using DevExpress.XtraEditors.Registrator;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraEditors.ViewInfo;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;

namespace EvtaTro.Tools.Common.UI.DevEx.Repositories {
	public class PTDevxRepositoryItemComboBox : RepositoryItemComboBox {
		/// <summary>
		/// Backing field for the overridden property; the override never reads the base value, so
		/// Assign has to copy this field.
		/// </summary>
		private EditValueChangedFiringMode m_editMode;

		internal const string EditorName = "PTDevxComboBoxEdit";
		static PTDevxRepositoryItemComboBox() {
			RegisterEditor();
		}

		public PTDevxRepositoryItemComboBox() {

		}

		/// <summary>
		/// Must match the name registered in RegisterEditor so DevExpress pairs this item with its
		/// editor and view info.
		/// </summary>
		public override string EditorTypeName {
			get {
				return EditorName;
			}
		}

		public static void RegisterEditor() {
			EditorRegistrationInfo.Default.Editors.Add(new EditorClassInfo(EditorName, typeof(PTDevxComboBoxEdit), typeof(PTDevxRepositoryItemComboBox), typeof(ComboBoxViewInfo), new ButtonEditPainter(), true, null));
		}

		public override EditValueChangedFiringMode EditValueChangedFiringMode {
			get {
				return m_editMode;
			}
			set {
				m_editMode = value;
			}
		}

		public StyleHelper StyleHelper { get; internal set; }
		public IScrollBarStyle ScrollBarStyle { get; set; }

		public override void Assign(RepositoryItem item) {
			BeginUpdate();
			try {
				base.Assign(item);
				PTDevxRepositoryItemComboBox source = item as PTDevxRepositoryItemComboBox;
				if (source != null) {
					// Copied after base.Assign, so the source's values are the ones kept; items of
					// other types get only base settings.
					m_editMode = source.EditValueChangedFiringMode;
					this.StyleHelper = source.StyleHelper;
					this.ScrollBarStyle = source.ScrollBarStyle;
				}
			}
			finally {
				EndUpdate();
			}
		}
	}
}
