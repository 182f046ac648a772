using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Resources;
using DevExpress.LookAndFeel;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Calendar;
using DevExpress.XtraEditors.ViewInfo;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.Services.Style.Data;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class DateEditControl : XtraUserControl
    {
        private System.ComponentModel.IContainer components;
        protected PTDevxDateEdit dtDate;

        public DateEditControl()
        {
            InitializeComponent();

            //Hook up to various DateEdit events.
            dtDate.DrawItem += dtDate_DrawItem;
            dtDate.EditValueChanging += dtDate_EditValueChanging;
            dtDate.Properties.CustomToday += PTDEvxDateEdit_Properties_CustomToday;
        }

        public void ResetStyle(CommonStyle commonStyle)
        {
            commonStyle = GetStyle(commonStyle);

            dtDate.Properties.WindowStyle = GetStyle(commonStyle.styles.window);
            dtDate.Properties.DatePickerStyle = GetStyle(commonStyle.styles.datePicker);
        }

		public virtual Size EditorSize
        {
            get
            {
                return dtDate.Size;
            }
            set
            {
                dtDate.Size = value;
            }
        }

        public bool AllowOldDatesToBeSelected
        {
            get { return dtDate.AllowOldDates; }
            set { dtDate.AllowOldDates = value; }
        }

        public IEvtaTroTraderService EvtaTroTraderService
        {
            private get { return dtDate.EvtaTroTraderService; }
            set { dtDate.EvtaTroTraderService = value; }
        }

        private void PTDEvxDateEdit_Properties_CustomToday(object sender, CustomTodayEventArgs e)
        {
            if (EvtaTroTraderService != null)
            {
                e.Today = EvtaTroTraderService.GetServerTime();
            }
            else
            {
                e.Today = DateTime.UtcNow;
            }
        }

        void dtDate_EditValueChanging(object sender, DevExpress.XtraEditors.Controls.ChangingEventArgs e)
        {
            if (!AllowOldDatesToBeSelected && !ValidateDateTime(Convert.ToDateTime(e.NewValue, CultureInfo.InvariantCulture)))
            {
                e.Cancel = true;
            }
        }

        void dtDate_DrawItem(object sender, CustomDrawDayNumberCellEventArgs e)
        {
            if (!ValidateDateTime(e.Date))
            {
                e.Style.ForeColor = Color.Gray;
            }
        }

        public DateEdit DateEdit
        {
            get
            {
                return dtDate;
            }
        }

        public DateTime DateTime
        {
            get
            {
                return dtDate.DateTime.Date + CurrentTimeOfDay;
            }

            set
            {
                dtDate.DateTime = value.Date + CurrentTimeOfDay;
            }
        }
        
        private TimeSpan CurrentTimeOfDay
        {
            get
            {
                return EvtaTroTraderService != null ? EvtaTroTraderService.GetServerTime().TimeOfDay : DateTime.UtcNow.TimeOfDay;
            }
        }

        protected bool ValidateDateTime(DateTime selectedDateTime)
        {
            return dtDate.ValidateDateTime(selectedDateTime);
        }

        public static T GetStyle<T>(T baseStyle) where T : IStyle, new()
        {
            if (baseStyle == null)
            {	//Create default style.
                baseStyle = new T();
                baseStyle.Reset();
            }

            return baseStyle;
        }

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
            this.dtDate = new PTDevxDateEdit();
            ((System.ComponentModel.ISupportInitialize)(this.dtDate.Properties.VistaTimeProperties)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dtDate.Properties)).BeginInit();
            this.SuspendLayout();
            // 
            // dtDate
            // 
            this.dtDate.EditValue = null;
            this.dtDate.Location = new System.Drawing.Point(3, 3);
            this.dtDate.Name = "dtDate";
            this.dtDate.Properties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
                new DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)});
            this.dtDate.Properties.VistaTimeProperties.Buttons.AddRange(new DevExpress.XtraEditors.Controls.EditorButton[] {
                new DevExpress.XtraEditors.Controls.EditorButton()});
            this.dtDate.Size = new System.Drawing.Size(100, 20);
            this.dtDate.TabIndex = 0;
            // 
            // DateEditControl
            // 
            this.Appearance.BackColor = System.Drawing.Color.Transparent;
            this.Appearance.Options.UseBackColor = true;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.dtDate);
            this.Name = "DateEditControl";
            this.Size = new System.Drawing.Size(128, 25);
            ((System.ComponentModel.ISupportInitialize)(this.dtDate.Properties.VistaTimeProperties)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dtDate.Properties)).EndInit();
            this.ResumeLayout(false);
        }
    }
}
