/*
 * Date editor that can refuse past dates. The popup calendar gets ValidateDateTime as its check,
 * and that check rejects a day before the server's current day only when a trader service has been
 * assigned and AllowOldDates is false. Assigning the service also moves the editor's value to the
 * server time. The constructor fixes a 3D look-and-feel that ignores the application default.
 */
using System;
using System.ComponentModel;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using EvtaTro.Tools.Common.UI.DevEx.Forms;
using EvtaTro.Tools.Common.UI.DevEx.Repositories;
using DevExpress.LookAndFeel;
using DevExpress.XtraEditors;
using DevExpress.XtraEditors.Popup;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    /// <summary>
    /// Разрешает или запрещает выставление прошедшей даты в дейтпикере.
    /// Выставление дат запрещается только если сервис biz задан свойством EvtaTroTraderService.
    /// </summary>
    public class PTDevxDateEdit : DateEdit
    {
        /// <summary>
        /// Null until EvtaTroTraderService is set; while it is null every date is accepted.
        /// </summary>
        private IEvtaTroTraderService mEvtaTroTraderService;
        /// <summary>
        /// Holds the form from the most recent CreatePopupForm call.
        /// </summary>
        private PTDevxPopupDateEditForm popupDateEditForm;
        /// <summary>
        /// Public field read on each validation, so a later change takes effect at the next check.
        /// The parameterless constructor sets it to true.
        /// </summary>
        public bool AllowOldDates;

        static PTDevxDateEdit()
        {
            PTDevxRepositoryItemDateEdit.Register();
        }

        public PTDevxDateEdit() : this(true)
        { }

        public PTDevxDateEdit(bool allowOldDates)
        {
            AllowOldDates = allowOldDates;
            
            // UseDefaultLookAndFeel is turned off right after this. Otherwise the editor would
            // follow the application-wide default instead of Style3D.
            Properties.LookAndFeel.Style = LookAndFeelStyle.Style3D;
            Properties.LookAndFeel.UseDefaultLookAndFeel = false;
            Properties.LookAndFeel.UseWindowsXPTheme = false;
        }

        protected override PopupBaseForm CreatePopupForm()
        {
            popupDateEditForm = new PTDevxPopupDateEditForm(this);
            // The popup holds a delegate to this instance's method, so each check sees the current
            // service and AllowOldDates.
            popupDateEditForm.validateDateTime = ValidateDateTime;
            return popupDateEditForm;
        }

        public override string EditorTypeName
        {
            get { return "PTDevxDateEdit"; }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public new PTDevxRepositoryItemDateEdit Properties
        {
            get { return base.Properties as PTDevxRepositoryItemDateEdit; }
        }

        /// <summary>
        /// Returns true when no service is set or old dates are allowed, and calls the service only
        /// when neither holds.
        /// </summary>
        protected internal bool ValidateDateTime(DateTime selectedDateTime)
        {
            if (mEvtaTroTraderService == null)
                return true;
            if(AllowOldDates)
                return true;

            // The selection's time of day is dropped before comparing, so every hour of a given
            // day passes or fails together.
            return selectedDateTime.Date >= mEvtaTroTraderService.GetServerToday();
        }

        internal IEvtaTroTraderService EvtaTroTraderService
        {
            get 
            { 
                return mEvtaTroTraderService; 
            }
            // Setting a non-null service replaces the editor value with the server time. Setting
            // null only clears the service and leaves the value as it was.
            set
            {
                mEvtaTroTraderService = value;
                if (mEvtaTroTraderService != null)
                {
                    DateTime = mEvtaTroTraderService.GetServerTime();
                }
            }
        }
    }
}
