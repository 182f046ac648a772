using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using DevExpress.Utils;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Controls;
using EvtaTro.Tools.Common;
using EvtaTro.Tools.Common.UI.DevEx.BindingHelpers;
using EvtaTro.Tools.Common.UI.DevEx.Controls;
using EvtaTro.Tools.RiskManager.View.Data;

namespace EvtaTro.Tools.RiskManager.UI.DevEx.Controls
{
    /// <summary>
    /// Provides account selection
    /// User can switch between different Offices and Customers
    /// </summary>
    public class AccountSelectorControl : Common.UI.DevEx.Controls.AccountSelectorControlBase
    {
        private System.ComponentModel.IContainer components;

        private PanelControl PanelLine;

        private PTDevxLookUpEdit cboCustomers;

        private PTDevxLookUpEdit cboOffices;

        #region Public Events
        /// <summary>
        /// Raised when user selects new office
        /// </summary>
        public event EventHandler OfficeValueChanged;

        /// <summary>
        /// Raised when user selects new customer
        /// </summary>
        public event EventHandler CustomerValueChanged;
        #endregion

        #region Constructors
        /// <summary>
        /// Creates a new instance of account selector control
        /// </summary>
        public AccountSelectorControl()
        {
            InitializeComponent();
        }
        #endregion

        #region Protected Properties
        /// <summary>
        /// Protected. Gets control hosting office dropdown
        /// </summary>
        protected override Control OfficeDropDown
        {
            get { return cboOffices; }
        }

        /// <summary>
        /// Protected. Gets control hosting customer dropdown
        /// </summary>
        protected override Control PersonDropDown
        {
            get { return cboCustomers; }
        }

        /// <summary>
        /// Protected. Gets control containing control panel
        /// </summary>
        protected override Control Panel
        {
            get { return PanelLine; }
        }
        #endregion

        #region Public Properties
        /// <summary>
        /// Public. Gets or sets EditValue for internal customer dropdown
        /// </summary>
        public long CustomerEditValue
        {
            get { return (long)cboCustomers.EditValue; }

            set { cboCustomers.EditValue = value; }
        }

        /// <summary>
        /// Public. Gets or sets EditValue for internal office dropdown
        /// </summary>
        public long OfficeEditValue
        {
            get { return (long)cboOffices.EditValue; }

            set { cboOffices.EditValue = value; }
        }

        /// <summary>
        /// Gets or sets visibility of CustomerDropDown
        /// </summary>
        public bool CustomerDropDownVisible
        {
            get { return cboCustomers.Visible; }
            set { cboCustomers.Visible = value; }
        }

        /// <summary>
        /// Gets or sets visibility of OfficeDropDown
        /// </summary>
        public bool OfficeDropDownVisible
        {
            get { return cboOffices.Visible; }
            set { cboOffices.Visible = value; }
        }
        #endregion

        #region Public Methods
        #region Offices
        /// <summary>
        /// Public. Configures internal office combobox
        /// </summary>
        /// <param name="officeDataSource">Office datasource</param>
        /// <param name="selectedOffice">Selected office</param>
        /// <param name="officeValueChangedHandler">EditValueChanged handler for office combobox</param>
        public void SetupOffices(
                                IEnumerable<OfficeData> officeDataSource,
                                OfficeData selectedOffice,
                                EventHandler officeValueChangedHandler)
        {
            if (officeValueChangedHandler != null)
            {
                OfficeValueChanged -= officeValueChangedHandler;
            }

            SetupOfficesCore(officeDataSource, selectedOffice);

            if (officeValueChangedHandler != null)
            {
                OfficeValueChanged += officeValueChangedHandler;
            }
        }

        /// <summary>
        /// Private. Configures internal office combobox
        /// </summary>
        /// <param name="officeDataSource">Office datasource</param>
        /// <param name="selectedOffice">Selected office</param>
        private void SetupOfficesCore(IEnumerable<OfficeData> officeDataSource, OfficeData selectedOffice)
        {
            cboOffices.SetupLookUpEdit(officeDataSource.ToArray(), selectedOffice, cboOffices_EditValueChanged);
        }
        #endregion

        #region Customers
        /// <summary>
        /// Public. Configures internal customer combobox
        /// </summary>
        /// <param name="customerDataSource">Customer datasource</param>
        /// <param name="selectedCustomer">Selected customer</param>
        /// <param name="customerValueChangedHandler">EditValueChanged handler for customer combobox</param>
        public void SetupCustomers(
                                   IEnumerable<CustomerData> customerDataSource,
                                   CustomerData selectedCustomer,
                                   EventHandler customerValueChangedHandler)
        {
            if (customerValueChangedHandler != null)
            {
                CustomerValueChanged -= customerValueChangedHandler;
            }

            SetupCustomersCore(customerDataSource, selectedCustomer);

            if (customerValueChangedHandler != null)
            {
                CustomerValueChanged += customerValueChangedHandler;
            }
        }

        /// <summary>
        /// Private. Configures internal customer combobox
        /// </summary>
        /// <param name="customerDataSource">Customer datasource</param>
        /// <param name="selectedCustomer">Selected customer</param>
        private void SetupCustomersCore(IEnumerable<CustomerData> customerDataSource, CustomerData selectedCustomer)
        {
            cboCustomers.SetupLookUpEdit(customerDataSource.ToArray(), selectedCustomer, cboCustomers_EditValueChanged);
        }
        #endregion

        /// <summary>
        /// Public. Retrieves office selected in internal combobox
        /// </summary>
        /// <returns>Office selected</returns>
        public OfficeData GetOfficeEditValue()
        {
            return cboOffices.GetEditValue<OfficeData>();
        }

        /// <summary>
        /// Public. Retrieves customer selected in internal combobox
        /// </summary>
        /// <returns>Customer selected</returns>
        public CustomerData GetCustomerEditValue()
        {
            return cboCustomers.GetEditValue<CustomerData>();
        }

        /// <summary>
        /// Public. Subscribes the given handlers to the office and customer
        /// value changed events of this control
        /// </summary>
        /// <param name="officeChangedHandler">EditValue changed handler for internal combo box with Offices</param>
        /// <param name="customerChangedHandler">EditValue changed handler for internal combo box with Customers</param>
        public void SubscribeToEditorEvents(EventHandler officeChangedHandler, EventHandler customerChangedHandler)
        {
            OfficeValueChanged += officeChangedHandler;
            CustomerValueChanged += customerChangedHandler;
        }
        #endregion

        #region Event handlers
        private void cboOffices_EditValueChanged(object sender, EventArgs e)
        {
            OnOfficeValueChanged(e);
        }

        /// <summary>
        /// Raises OfficeValueChanged event
        /// </summary>
        /// <param name="e">Event data</param>
        protected virtual void OnOfficeValueChanged(EventArgs e)
        {
            var tmpHandler = OfficeValueChanged;

            if (tmpHandler != null)
            {
                tmpHandler(this, e);
            }
        }

        private void cboCustomers_EditValueChanged(object sender, EventArgs e)
        {
            OnCustomerValueChanged(e);
        }

        /// <summary>
        /// Protected. Raises CustomerValueChanged event
        /// </summary>
        /// <param name="e">Event data</param>
        protected virtual void OnCustomerValueChanged(EventArgs e)
        {
            var tmpHandler = CustomerValueChanged;

            if (tmpHandler != null)
            {
                tmpHandler(this, e);
            }
        }

        private void OnDropDownVisibleChanged(object sender, EventArgs e)
        {
            this.SetComboSizes();
        }
        #endregion

        #region Unregioned
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            PanelLine = new DevExpress.XtraEditors.PanelControl();
            cboCustomers = new PTDevxLookUpEdit();
            cboOffices = new PTDevxLookUpEdit();

            ((System.ComponentModel.ISupportInitialize)(cboCustomers.Properties))
                .BeginInit();
            ((System.ComponentModel.ISupportInitialize)(cboOffices.Properties))
                .BeginInit();
            SuspendLayout();
            // 
            // PanelLine
            // 
            this.PanelLine.BackColor = Color.Transparent;
            this.PanelLine.BorderStyle = BorderStyles.NoBorder;
            this.PanelLine.Location = new Point(120, 8);
            this.PanelLine.Name = "PanelLine";
            this.PanelLine.Size = new Size(10, 1);
            this.PanelLine.TabIndex = 1;
            // 
            // cboOffices
            // 
            this.cboOffices.Location = new Point(0, 0);
            this.cboOffices.Name = "cboOffices";
            this.cboOffices.Properties.Buttons.AddRange(
                                                        new[]
                                                            {
                                                                new EditorButton(
                                                                    ButtonPredefines
                                                                        .Combo),
                                                            });
            this.cboOffices.Size = new Size(121, 21);
            this.cboOffices.EditValueChanged += cboOffices_EditValueChanged;
            this.cboOffices.VisibleChanged += OnDropDownVisibleChanged;
            this.cboOffices.TabIndex = 0;
            // 
            // cboCustomers
            // 
            this.cboCustomers.Location = new Point(128, 0);
            this.cboCustomers.Name = "cboCustomers";
            this.cboCustomers.Properties.Buttons.AddRange(
                                                          new[]
                                                              {
                                                                  new EditorButton(
                                                                      ButtonPredefines
                                                                          .Combo),
                                                              });
            this.cboCustomers.Size = new Size(104, 21);
            this.cboCustomers.EditValueChanged += cboCustomers_EditValueChanged;
            this.cboCustomers.VisibleChanged += OnDropDownVisibleChanged;
            this.cboCustomers.TabIndex = 2;

            // 
            // AccountSelectorControl
            // 
            AutoScaleDimensions = new SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            BackColor = Color.Transparent;
            BackgroundImageLayout = ImageLayout.Zoom;
            Controls.Add(PanelLine);
            Controls.Add(cboOffices);
            Controls.Add(cboCustomers);
            Name = "AccountSelectorControl";
            Size = new Size(232, 21);
            ((System.ComponentModel.ISupportInitialize)(this.cboCustomers.Properties))
                .EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.cboOffices.Properties))
                .EndInit();
            ResumeLayout(false);
        }
        #endregion
    }
}
