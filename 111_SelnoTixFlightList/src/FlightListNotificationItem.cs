using System.ComponentModel;
using System.Windows.Media;

namespace SelnoTix.FlightList
{
    /// <summary>
    /// Abstract base for flight list notifications; each one carries an image and the tooltip text
    /// shown for it.
    /// </summary>
    public abstract class FlightListNotificationItem : INotifyPropertyChanged
    {
        #region Properties

        /// <summary>
        /// Image that represents the notification
        /// </summary>
        public ImageSource Image { get; set; }

        /// <summary>
        /// text that will be displayed on selection
        /// </summary>
        public string ToolTipText { get; set; }

        #endregion

        #region INotifyPropertyChanged Members

        public event PropertyChangedEventHandler PropertyChanged;

        #endregion
    }
}
