using System;

namespace EvtaTro.Tools.Common.ViewModel
{
    /// <summary>
    /// The view model behind a tool: it executes the tool's orders and is disposed with the tool.
    /// </summary>
    public abstract class ViewModelBase : IDisposable
    {
        public abstract void ExecuteOrders();

        public virtual void Dispose()
        {
        }
    }
}
