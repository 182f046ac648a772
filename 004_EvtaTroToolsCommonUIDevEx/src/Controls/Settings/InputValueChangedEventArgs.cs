/*
 * Event data carrying one double, set in the constructor and read back unchanged through Value.
 */
using System;

namespace EvtaTro.Tools.Common.UI.DevEx.Controls.Settings
{
    public class InputValueChangedEventArgs : EventArgs
    {
        private readonly double m_Value;

        public InputValueChangedEventArgs(double value)
        {
            m_Value = value;
        }

        public double Value
        {
            get { return m_Value; }
        }
    }
}
