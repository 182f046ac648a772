using System.Collections.Generic;

namespace Models.Accounts
{
    /// <summary>
    /// The office and person pickers an account manager drives: their lists, choices, texts,
    /// visibility and tooltips. T is the type of a person item.
    /// </summary>
    public interface IAccountManagerDataProvider<T>
    {
        bool Visible { get; set; }
        bool IsAccountOfficesComboBoxEditable { get; set; }
        bool IsPersonTextBoxVisible { get; set; }
        bool IsPersonComboBoxVisible { get; set; }
        bool IsPersonTextBoxEnabled { get; set; }
        bool IsPersonComboBoxEnabled { get; set; }
        IEnumerable<PTAccountListItem> AccountOfficesCollection { get; set; }
        PTAccountListItem OfficeSelected { get; set; }
        int AccountOfficesSelectedIndex { get; set; }
        string AccountOfficeComboBoxText { get; set; }
        IEnumerable<T> PersonsCollection { get; set; }
        T SelectedPerson { get; set; }
        int PersonsSelectedIndex { get; set; }
        string PersonComboBoxText { get; set; }
        string PersonTextBoxText { get; set; }
        string OfficeToolTipText { get; set; }
        string PersonToolTipText { get; set; }
        void UpdateAccountOfficesCollection(List<PTAccountListItem> officesList);
        void UpdatePersonsCollection(List<T> personsList);
    }
}
