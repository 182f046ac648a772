using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class AccountSelectorControlBase : UserControl
    {
        protected virtual Control OfficeDropDown
        {
            get
            {
                throw new NotImplementedException("This property is not supported in the base control.");
            }
        }

        protected virtual Control PersonDropDown
        {
            get
            {
                throw new NotImplementedException("This property is not supported in the base control.");
            }
        }

        protected virtual Control Panel
        {
            get
            {
                throw new NotImplementedException("This property is not supported in the base control.");
            }
        }

        protected AccountSelectorControlBase()
        {
            //Set variable default values.
            PersonWidthPercent = 60;
        }

        [Description("Gets or sets the width of the person box, expressed as a percentage of the control's width.")]
        public int PersonWidthPercent
        {
            get;
            set;
        }

        protected virtual void SetComboSizes()
        {
            if (OfficeDropDown == null || PersonDropDown == null || Panel == null)
            {
                return;
            }

            if (OfficeDropDown.Visible && PersonDropDown.Visible)
            {
                OfficeDropDown.Width = (Width - Panel.Width) * (100 - PersonWidthPercent) / 100;
                Panel.Top = (Height - Panel.Height) / 2;
                Panel.Left = OfficeDropDown.Width;
                Panel.Visible = true;
                PersonDropDown.Left = Panel.Left + Panel.Width;
                PersonDropDown.Width = Width - PersonDropDown.Left;
            }
            else
            {
                Panel.Visible = false;

                if (OfficeDropDown.Visible)
                {
                    //User just office.
                    OfficeDropDown.Width = Width;
                    OfficeDropDown.Left = 0;
                }
                else
                {
                    PersonDropDown.Width = Width;
                    PersonDropDown.Left = 0;
                }
            }
        }
    }
}
