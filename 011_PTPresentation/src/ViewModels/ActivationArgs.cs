using System;

namespace PTPresentation.ViewModels
{
    /// <summary>
    /// Tells whether a quote view was activated or deactivated.
    /// </summary>
    public class ActivationArgs : EventArgs
    {
        public ActivationArgs(QuoteViewModelAction action)
        {
            this.Action = action;
        }

        public QuoteViewModelAction Action { get; private set; }
    }
}
