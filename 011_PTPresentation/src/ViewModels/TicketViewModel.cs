namespace PTPresentation.ViewModels
{
    /// <summary>
    /// State of an order ticket view that the program's account panel reads and sets.
    /// </summary>
    public class TicketViewModel
    {
        public TicketViewModel()
        {
            this.AccountsSelector = new AccountsSelectorViewModel();
        }

        public bool IsProductComboBoxEnabled { get; set; }

        public AccountsSelectorViewModel AccountsSelector { get; private set; }
    }

    /// <summary>
    /// The ticket's office and account choice.
    /// </summary>
    public class AccountsSelectorViewModel
    {
        public bool IsControlEnabled { get; set; }

        public object OfficeSelected { get; set; }
    }

    /// <summary>
    /// Model of the order view.
    /// </summary>
    public class OrderViewModel
    {
    }
}
