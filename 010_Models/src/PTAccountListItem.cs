/*
 * A list item whose value text is the person number when it wraps an account structure.
 */
using BridgeTraderInterfaces;

namespace Models
{
    public class PTAccountListItem : PTListItem<object>
    {
        public PTAccountListItem(object value, string display)
            :
            base(value, display)
        { }

        public override string value
        {
            get
            {
                // Any other wrapped value falls back to its own ToString text.
                if (valueObject is accountInfoStruct)
                {
                    accountInfoStruct account = (accountInfoStruct)valueObject;
                    return account.PersonNumber.ToString();
                }
                return valueObject == null ? null : valueObject.ToString();
            }
        }
    }
}
