/*
 * Compound editor that pairs a lookup edit with a narrow spin button. Spinning moves ItemIndex one
 * row through the lookup's data source, clamped at both ends, and does nothing while no row is
 * selected. SelectedEditValue is stored separately from the lookup, and DoubleFormat only forwards
 * to FormatHelper.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraEditors.Controls;
using EvtaTro.Tools.Common.UI.Data;
using EvtaTro.Tools.Common.UI.DevEx.Helpers;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class SpinLookUpEditControl : DevExpress.XtraEditors.XtraUserControl
    {
        private object selectedEditValue;
        private System.ComponentModel.IContainer components;
        private PTDevxLookUpEdit lookUpEdit;
        private DevExpress.XtraEditors.SpinEdit spinEdit;

        public SpinLookUpEditControl()
        {
            InitializeComponent();
        }

        public object SelectedEditValue
        {
            get { return selectedEditValue; }
            set { selectedEditValue = value; }
        }

        public DevExpress.XtraEditors.LookUpEdit LookUpEdit
        {
            get { return lookUpEdit; }
        }

        public DoubleFormat DoubleFormat
        {
            set { FormatHelper.SetLookUpEditFormat(lookUpEdit, value); }
        }

        /// <summary>
        /// The upper bound comes from GetDataSourceRowCount, so with 5 rows the index stops at 4.
        /// Spinning down stops at 0.
        /// </summary>
        void spinEdit_Spin(object sender, DevExpress.XtraEditors.Controls.SpinEventArgs e)
        {
            if (lookUpEdit.ItemIndex > -1)
            {
                if (e.IsSpinUp) //spin up
                {
                        // Step up only while a later item exists.
                        if (lookUpEdit.ItemIndex < lookUpEdit.Properties.GetDataSourceRowCount() - 1)
                            lookUpEdit.ItemIndex += 1;
                        // Returning here whether or not the index moved keeps an upward spin from
                        // reaching the spin-down step below.
                        return;
                }

                    // spin down
                if (lookUpEdit.ItemIndex > 0)
                    lookUpEdit.ItemIndex -= 1;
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
        /// Layout: the lookup sits at x 3 with width 100, and the spin button follows at x 104 with
        /// width 20.
        /// </summary>
        private void InitializeComponent()
        {
            this.lookUpEdit = new PTDevxLookUpEdit();
            this.spinEdit = new DevExpress.XtraEditors.SpinEdit();
            ((System.ComponentModel.ISupportInitialize)(this.lookUpEdit.Properties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.spinEdit.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // lookUpEdit
            // 
            this.lookUpEdit.Location = new System.Drawing.Point(3, 3);
            this.lookUpEdit.Name = "lookUpEdit";
            this.lookUpEdit.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
            new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.lookUpEdit.Size = new System.Drawing.Size(100, 20);
            this.lookUpEdit.TabIndex = 0;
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
            // SpinLookUpEditControl
            // 
            this.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.Appearance.Options.UseBackColor = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.spinEdit);
            this.Controls.Add(this.lookUpEdit);
            this.Name = "SpinComboEditControl";
            this.Size = new System.Drawing.Size(128, 25);
            ((System.ComponentModel.ISupportInitialize)(this.lookUpEdit.Properties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.spinEdit.Properties)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
