using System;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls
{
    public class CustomTodayEventArgs : EventArgs
    {
        public DateTime Today
        {
            get { return fToday; }
            set { fToday = value; }
        }

        DateTime fToday = DateTime.Today.ToUniversalTime();
    }
}
