using EvtaTro.Tools.Common.UI.DevEx.Repositories;
using DevExpress.XtraGrid.Columns;
using DevExpress.XtraGrid.Views.Base;
using System.Windows.Forms;
using DevExpress.XtraEditors.Repository;
using DevExpress.XtraEditors.ButtonPanel;
using DevExpress.XtraEditors;
using EvtaTro.Tools.Common.Services.Style.Data;
using DevExpress.LookAndFeel;
using System.Drawing;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    class PTCheckedColumnFilterPopup : CheckedColumnFilterPopup
    {
        public PTCheckedColumnFilterPopup(ColumnView view, GridColumn column, Control owner, object creator)
            :base(view, column, owner, creator)
        {}

        protected override RepositoryItemPopupBase CreateRepositoryItem()
        {
            return new PTDevxRepositoryItemFilterComboBox();
        }

    }

    class PTFilterCheckedPopupContainerForm : CheckedColumnFilterPopup.FilterCheckedPopupContainerForm
    {
        public PTFilterCheckedPopupContainerForm(PopupContainerEdit ownerEdit) : base(ownerEdit) { }

        internal PTDevxFilterComboBox OwnerEdit
        {
            get { return base.OwnerEdit as PTDevxFilterComboBox; }
        }

        protected override void OnBeforeShowPopup()
        {
            if (OwnerEdit.StyleHelper != null)
            {
                //Use StyleHelper if it's set.
                BackColor = OwnerEdit.StyleHelper.CommonStyle.styles.window.backColor.ToCLRColor();
                OwnerEdit.StyleHelper.ApplyStyleToControl(OkButton);
                OwnerEdit.StyleHelper.ApplyStyleToControl(CloseButton);
            }
            else
            {
                BackColor = OwnerEdit.WindowStyle.windowBackColor.ToColor();
                ApplyButtonStyle(OkButton, OwnerEdit.WindowStyle);
                ApplyButtonStyle(CloseButton, OwnerEdit.WindowStyle);
            }
        }

        static void ApplyButtonStyle(SimpleButton button, IWindowStyle windowStyle)
        {
            button.Appearance.Font = windowStyle.font.ToFont();
            button.Appearance.ForeColor = windowStyle.font.foreColor.ToColor();
            button.Appearance.BackColor = windowStyle.buttonBackColor.ToColor();
            
            button.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.Style3D;
            button.Appearance.BorderColor = windowStyle.controlBorderColor.ToColor();
            button.LookAndFeel.UseDefaultLookAndFeel = false;
            button.LookAndFeel.Style = LookAndFeelStyle.Style3D;
            button.LookAndFeel.UseWindowsXPTheme = true;
        }
    }
}
