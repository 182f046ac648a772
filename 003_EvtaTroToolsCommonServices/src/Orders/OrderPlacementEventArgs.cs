/*
 * Carries the outcome of an order placement to event handlers, in a readonly field that is set
 * once by the constructor.
 */
using System;

using EvtaTro.Tools.Common.Data;

namespace EvtaTro.Tools.Common.Services.Orders
{
    public class OrderPlacementEventArgs : EventArgs
    {
        public readonly OrderPlacementResult Results;
        
        public OrderPlacementEventArgs(OrderPlacementResult results)
        {
            Results = results;
        }
    }
}
