/*
 * Abstract base for flight list notification entries, each holding an image and tooltip text.
 * Every setter stores the value and then raises PropertyChanged with the property's name, so bound
 * views refresh.
 */
using System.ComponentModel;
using System.Windows.Media;

namespace SelnoTix.FlightList
{
    public abstract class FlightListNotificationItem : INotifyPropertyChanged
    {
        #region Properties

        /// <summary>
        /// Image that represents the notification
        /// </summary>
        public ImageSource Image
        {
            get { return _image; }
            // Raises the event even when the new value equals the old one.
            set { _image = value; OnPropertyChanged("Image"); }
        }
        private ImageSource _image;

        /// <summary>
        /// text that will be displayed on selection
        /// </summary>
        public string ToolTipText
        {
            get { return _toolTipText; }
            set { _toolTipText = value; OnPropertyChanged("ToolTipText"); }
        }
        private string _toolTipText;

        #endregion

        #region INotifyPropertyChanged Members

        public event PropertyChangedEventHandler PropertyChanged;

        private void OnPropertyChanged(string propertyName)
        {
            // Copying to a local keeps the null check and the call on the same delegate if a
            // subscriber detaches in between.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
                handler(this, new PropertyChangedEventArgs(propertyName));
        }

        #endregion
    }
}
