using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.UI.Data;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class LookUpDateEditControl : DateEditControl
    {
        #region Private Members

        private LookUpDateEditMode m_EditMode;
        private System.ComponentModel.IContainer components;
        private PTDevxLookUpEdit cboDate;

        #endregion //Private Members

        #region Public Events

        public event System.EventHandler<LookUpDateEventArgs> EditValueChanged;

        #endregion //Public Events

        #region Constructors

        public LookUpDateEditControl()
            : this(LookUpDateEditMode.LookUpEdit)
        {
        }

        public LookUpDateEditControl(LookUpDateEditMode initialEditMode)
        {
            InitializeComponent();

            m_EditMode = initialEditMode;

            //Wireup internal editor events.
            dtDate.EditValueChanged += dtDate_EditValueChanged;
        }

        #endregion //Constructors

        #region Public Properties

        public LookUpEdit LookUpEdit
        {
            get
            {
                return cboDate;
            }
        }

        public LookUpDateEditMode EditMode
        {
            get { return m_EditMode; }
            set
            {
                m_EditMode = value;
                SetVisibleEditControl(m_EditMode);
            }
        }

		public override Size EditorSize
        {
            get
            {
                return dtDate.Size;
            }
            set
            {
                dtDate.Size = value;
                cboDate.Size = value;
            }
        }

        #endregion //Public Properties

        #region Protected Methods

        protected virtual void RaiseEditValueChanged(LookUpDateEventArgs e)
        {
            EventHandler<LookUpDateEventArgs> handler = EditValueChanged;

            if (handler != null)
            {
                handler(this, e);
            }
        }

        protected void RaiseEditValueChanged(LookUpDateEditMode mode)
        {
            RaiseEditValueChanged(new LookUpDateEventArgs(mode));
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #endregion //Protected Methods

        #region Private Methods

        private void LookUpDateEditControl_Load(object sender, System.EventArgs e)
        {
            SetVisibleEditControl(m_EditMode);
        }

        private void cboDate_EditValueChanged(object sender, System.EventArgs e)
        {
            RaiseEditValueChanged(LookUpDateEditMode.LookUpEdit);
        }

        private void dtDate_EditValueChanged(object sender, System.EventArgs e)
        {
            RaiseEditValueChanged(LookUpDateEditMode.DateEdit);
        }

        private void SetVisibleEditControl(LookUpDateEditMode editMode)
        {
            var control = FindForm();

            if (this.IsDisposed)
            {
                return;
            }

            if (IsHandleCreated || (control != null && control.IsHandleCreated))
            {
                if (this.InvokeRequired)
                {
                    Invoke(new SetVisibleEditControlDelegate(SetVisibleEditControlCore),
                        new object[] { editMode });
                }
                else
                {
                    SetVisibleEditControlCore(editMode);
                }
            }
        }

        void SetVisibleEditControlCore(LookUpDateEditMode editMode)
        {
            foreach (Control innerControl in Controls)
            {
                if (innerControl is BaseEdit)
                {
                    innerControl.Visible = false;
                    innerControl.Enabled = false;
                }
            }

            BaseEdit activeControl = null;
            // Make only the passed edit control visible, by default, both will be hidden.
            switch (editMode)
            {
                case LookUpDateEditMode.LookUpEdit:
                    activeControl = cboDate;
                    break;
                case LookUpDateEditMode.DateEdit:
                    activeControl = dtDate;
                    break;
            }

            if (activeControl != null)
            {
                activeControl.Visible = true;
                activeControl.Enabled = true;
            }
        }

        private void InitializeComponent()
        {
            this.cboDate = new PTDevxLookUpEdit();
            ((System.ComponentModel.ISupportInitialize)(this.cboDate.Properties)).BeginInit();
            // 
            // cboDate
            // 
            this.cboDate.Location = new System.Drawing.Point(3, 3);
            this.cboDate.Name = "cboDate";
            this.cboDate.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
                new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.cboDate.Size = new System.Drawing.Size(100, 20);
            this.cboDate.TabIndex = 0;
            this.cboDate.EditValueChanged += new System.EventHandler(this.cboDate_EditValueChanged);
            // 
            // LookUpDateEditControl
            // 
            this.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.Appearance.Options.UseBackColor = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.cboDate);
            this.Name = "LookUpDateEditControl";
            this.Size = new System.Drawing.Size(128, 25);
            ((System.ComponentModel.ISupportInitialize)(this.cboDate.Properties)).EndInit();
            this.Load += new System.EventHandler(this.LookUpDateEditControl_Load);
            this.ResumeLayout(false);
        }

        #endregion //Private Methods

        #region Nested Types

        private delegate void SetVisibleEditControlDelegate(LookUpDateEditMode editMode);

        #endregion Nested Types
    }
}
