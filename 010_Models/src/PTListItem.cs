using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows;

namespace Models
{
    /// <summary>
    /// Display/value pair for combo boxes. The bound value is the typed valueObject, and the list
    /// text is display.
    /// </summary>
    public class PTListItem<T>
        :
        INotifyPropertyChanged
    {
        #region Fields

        /// <summary>
        /// Must match the display property's name. It is used both for the combo DisplayMember and
        /// for PropertyChanged, so a rename needs both updated.
        /// </summary>
        private const string displayMember = "display";

        /// <summary>
        /// Binding ValueMember to valueObject makes SelectedValue return the typed object, not the
        /// string in value.
        /// </summary>
        private const string valueMember = "valueObject";

        private readonly string mValue;

        private string mDisplay;

        #endregion //Fields

        #region Constructors / Initializers

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Initializes a new instance of the <see cref="PTListItem{T}"/> class.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <param name="display">The display.</param>
        public PTListItem(T value, string display)
        {
            // value.ToString() runs here, so a null value throws at construction. The string is
            // captured once and is not refreshed if the object later changes.
            mDisplay = display;
            this.valueObject = value;
            mValue = value.ToString();
        }

        #endregion //Constructors / Initializers

        #region Properties

        /// <summary>
        /// Gets or sets the text alignment.
        /// </summary>
        public TextAlignment WPFTextAlignment { get; set; } 

         
        /// <summary>
        /// Gets the value.
        /// </summary>
        /// <value>The value.</value>
        public T valueObject { get; private set; }

        /// <summary>
        /// Gets the value.
        /// </summary>
        /// <value>The value.</value>
        public virtual string value
        {
            get { return mValue; }
        }

        public int valueToInteger
        {
            // Convert.ToInt32 throws for values that do not convert to an int, for example a
            // non-numeric string.
            get { return Convert.ToInt32(valueObject); }

        }

        /// <summary>
        /// Gets or sets the display.
        /// </summary>
        /// <value>The display.</value>
        public string display
        {
            get { return mDisplay; }
            set
            {
                mDisplay = value;
                // Only display raises change notification. valueObject and WPFTextAlignment do
                // not.
                OnPropertyChanged(displayMember);
            }
        }
        
        #endregion //Properties

        #region Methods

        /// <summary>
        /// Returns the display string for the collection.
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // Returning the display text lets controls that ignore DisplayMember still show the
            // label.
            return mDisplay;
        }

        /// <summary>
        /// Sets the control.
        /// </summary>
        /// <param name="dataCtrl">The data control.</param>
        /// <param name="list">The list.</param>
        /// <param name="selectedIndex">Index of the selected.</param>
        public static void SetControl(IComboBox dataCtrl, IList<PTListItem<T>> list, int selectedIndex = -1)
        {
            // Binds using this class's own member names, so callers need not know the property
            // names.
            ComboBoxExtensions.SetControl<PTListItem<T>>(dataCtrl, list, displayMember, valueMember, selectedIndex);
        }

        protected void OnPropertyChanged(string name)
        {
            // Copying the handler first keeps a concurrent unsubscribe from nulling it between the
            // check and the call.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, new PropertyChangedEventArgs(name));
            }
        }

        #endregion //Methods
    }
}
