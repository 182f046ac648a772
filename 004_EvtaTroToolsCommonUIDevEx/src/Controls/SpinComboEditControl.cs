/*
 * Compound editor that pairs a combo box with a narrow spin button, where spinning moves the
 * combo's selection one item up or down. The spin is clamped at both ends of the item list and
 * does nothing while no item is selected. SelectedEditValue is a plain stored value that is not
 * linked to the combo, and DoubleFormat only passes its value to FormatHelper.
 */
using System.ComponentModel;
using DevExpress.XtraEditors.Controls;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class SpinComboEditControl : DevExpress.XtraEditors.XtraUserControl
    {
        private object selectedEditValue;
        private System.ComponentModel.IContainer components;
        private PTDevxComboBoxEdit cboEdit;
        private DevExpress.XtraEditors.SpinEdit spinEdit;

        public SpinComboEditControl()
        {
            InitializeComponent();
        }

        public object SelectedEditValue
        {
            get { return selectedEditValue; }
            set { selectedEditValue = value; }
        }

        public DevExpress.XtraEditors.ComboBoxEdit ComboEdit
        {
            get { return cboEdit; }
        }

        public DoubleFormat DoubleFormat
        {
            set { FormatHelper.SetComboEditFormat(cboEdit, value); }
        }

        /// <summary>
        /// Example with three items: index 2 spun up stays at 2, index 0 spun down stays at 0, and
        /// index 1 moves to 2 or 0. Index -1 is left alone.
        /// </summary>
        void spinEdit_Spin(object sender, DevExpress.XtraEditors.Controls.SpinEventArgs e)
        {
            var index = cboEdit.SelectedIndex;

            if (index > -1)
            {
                if (e.IsSpinUp) //spin up
                {
                    if (index < cboEdit.Properties.Items.Count - 1)
                    {
                        cboEdit.SelectedIndex += 1;
                        return;
                    }
                }
                else // spin down
                {
                    if (index > 0)
                    {
                        cboEdit.SelectedIndex -= 1;
                    }
                }
            }
        }

        public DevExpress.XtraEditors.Controls.ComboBoxItemCollection Items
        {
            get { return cboEdit.Properties.Items; }
        }

        public int ItemCount
        {
            // Locks the item collection's SyncRoot, so the count is read while other code holding
            // that same lock is kept out.
            get
            {
                lock (((System.Collections.ICollection)cboEdit.Properties.Items).SyncRoot)
                {
                    return cboEdit.Properties.Items.Count;
                }
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Layout: the combo sits at x 3 with width 100, and the spin button follows at x 104 with
        /// width 20, inside a control 128 pixels wide.
        /// </summary>
        private void InitializeComponent()
        {
            this.cboEdit = new PTDevxComboBoxEdit();
            this.spinEdit = new DevExpress.XtraEditors.SpinEdit();
            ((System.ComponentModel.ISupportInitialize)(this.cboEdit.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.spinEdit.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // cboEdit
            // 
            this.cboEdit.Location = new System.Drawing.Point(3, 3);
            this.cboEdit.Name = "cboEdit";
            this.cboEdit.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.cboEdit.Size = new System.Drawing.Size(100, 20);
            this.cboEdit.Properties.ValidateOnEnterKey = true;
            this.cboEdit.TabIndex = 0;
            // 
            // spinEdit
            // 
            this.spinEdit.EditValue = new decimal(new int[] {
            0,
            0,
            0,
            0});
            this.spinEdit.Location = new System.Drawing.Point(104, 3);
            this.spinEdit.Name = "spinEdit";
            this.spinEdit.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton()});
            this.spinEdit.Size = new System.Drawing.Size(20, 20);
            this.spinEdit.TabIndex = 1;
            this.spinEdit.Spin += new DevExpress.XtraEditors.Controls.SpinEventHandler(this.spinEdit_Spin);
            // 
            // SpinComboEditControl
            // 
            this.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.Appearance.Options.UseBackColor = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.spinEdit);
            this.Controls.Add(this.cboEdit);
            this.Name = "SpinComboEditControl";
            this.Size = new System.Drawing.Size(128, 25);
            ((System.ComponentModel.ISupportInitialize)(this.cboEdit.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.spinEdit.Properties)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
