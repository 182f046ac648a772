using System;

namespace EvtaTro.Tools.Common.Services.EvtaTroTrader
{
    /// <summary>
    /// The trading server as the tools see it: its clock, and Execute when orders were executed.
    /// </summary>
    public interface IEvtaTroTraderService
    {
        event EventHandler Execute;

        DateTime GetServerTime();

        DateTime GetServerToday();
    }
}
