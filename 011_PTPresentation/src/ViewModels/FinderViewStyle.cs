/*
 * Keeps one shared label colour for a finder view and raises PropertyChanged when it is set, so
 * WPF bindings can refresh. The single instance comes from Instance, and SetPropertyColor sends a
 * FinderColorProperties value to the matching setter, passing any exception to a debug message
 * instead of rethrowing it.
 */
#region Using Directives
using System.ComponentModel;
using System.Diagnostics;
using System.Windows.Media;
#endregion

namespace PTPresentation.ViewModels
{
    public class FinderViewStyle : INotifyPropertyChanged
    {
        #region Private Members
        private static Color labelColor = Colors.Black;
        private static FinderViewStyle instance = new FinderViewStyle();
        #endregion Private Members

        #region INotifyPropertyChanged Members
        public event PropertyChangedEventHandler PropertyChanged;
        #endregion

        #region C'Tor
        /// <summary>
        /// Private, so Instance is the only way to get an object.
        /// </summary>
        private FinderViewStyle ()
        {
        }
        #endregion

        #region Private Methods
        private void OnPropertyChanged ( string name )
        {
            // Copying to a local keeps the null check and the call on the same delegate if another
            // thread unsubscribes in between.
            PropertyChangedEventHandler handler = PropertyChanged;
            if ( null != handler )
                handler ( this, new PropertyChangedEventArgs ( name ) );
        }
        #endregion

        #region Public Members
        public static FinderViewStyle Instance
        {
            get
            {
                return instance;
            }
        }
        public void SetPropertyColor ( FinderColorProperties property, Color color )
        {
            try
            {
                // Any property other than LabelColor falls through and nothing changes.
                switch ( property )
                {                    
                    case FinderColorProperties.LabelColor :
                        this.LabelColor = color;
                        break;
                }
            }
            catch (System.Exception ex)
            {
                // StackFrame(0) gives this method's own name, SetPropertyColor, for the message.
                Models.Application.ApplicationModel.AppMsgBox.DebugMsg ( ex, new StackFrame ( 0 ).GetMethod ().Name );
            }
        }

        public Color LabelColor
        {
            get 
            { 
                return labelColor; 
            }
            set 
            { 
                labelColor = value;
                // Raised even when the new colour equals the old one.
                OnPropertyChanged("LabelColor");
            }

        }


        #endregion
    }
}
