/*
 * Combo box editor that swaps in its own repository item and popup list. The static constructor
 * registers PTDevxRepositoryItemComboBox, and StyleHelper and ScrollBarStyle are pass-throughs to
 * that item. The popup form built here reads both back from the editor when it styles its list box
 * and scroll bars.
 */
using System.ComponentModel;
using EvtaTro.Tools.Common.Services.Style.Data;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;
using EvtaTro.Tools.Common.UI.DevEx.Repositories;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Popup;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class PTDevxComboBoxEdit : ComboBoxEdit
    {
        /// <summary>
        /// Runs once before the first instance is created, so the custom repository item is
        /// registered before any editor reads its properties.
        /// </summary>
        static PTDevxComboBoxEdit()
        {
            PTDevxRepositoryItemComboBox.RegisterEditor();
        }
        
        public PTDevxComboBoxEdit()
        {
            
        }

        public StyleHelper StyleHelper
        {
            get { return Properties.StyleHelper; }
            set { Properties.StyleHelper = value; }
        }

        public IScrollBarStyle ScrollBarStyle
        {
            get { return Properties.ScrollBarStyle; }
            set { Properties.ScrollBarStyle = value; }
        }

        /// <summary>
        /// DevExpress looks up the registered repository item by this name, so it has to match the
        /// name the registration uses.
        /// </summary>
        public override string EditorTypeName
        { 
            get { return "PTDevxComboBoxEdit"; }
        }
        
        /// <summary>
        /// Content serialization makes the designer write out the item's own settings. The as-cast
        /// gives null if the base item is of another type, and then StyleHelper and ScrollBarStyle
        /// throw.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public new PTDevxRepositoryItemComboBox Properties
        {
            get { return base.Properties as PTDevxRepositoryItemComboBox; }
        }

        /// <summary>
        /// PTPopupListBoxForm receives the owner as a ComboBoxEdit and casts it back to this type
        /// to read the style settings.
        /// </summary>
        protected override PopupBaseForm CreatePopupForm()
        {
            return new PTPopupListBoxForm(this);
        }
    }
}
