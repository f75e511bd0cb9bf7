/*
 * Holds the state of one preview entry: a header, a UI element, and flags for visibility and data
 * availability. It reports changes through INotifyPropertyChanged and two plain events. Setting
 * IsPreviewVisible raises both PropertyChanged and IsVisibleChanged. The two Signal methods are
 * how callers report data arriving or going away.
 */
namespace SelnoTix.UIUtilities.Preview_Control
{
    using System;
    using System.ComponentModel;
    using System.Windows;

    public class ASPreviewItem : IPreviewItem, INotifyPropertyChanged
    {
        /// <summary>
        /// Backs IsPreviewVisible, despite its name.
        /// </summary>
        private bool m_IsPreviewAvailable;
        private bool m_IsDataAvailable;
        private string m_Header;
        private UIElement m_Element;

        public event PropertyChangedEventHandler PropertyChanged;
        public event EventHandler NewDataAvailable;
        public event EventHandler IsVisibleChanged;

        public bool IsPreviewVisible
        {
            get => m_IsPreviewAvailable;
            // Every set raises the notifications even when the value is unchanged, and
            // PropertyChanged comes before IsVisibleChanged.
            set
            {
                m_IsPreviewAvailable = value;
                RaisePropertyChanged(nameof(IsPreviewVisible));
                RaiseIsVisibleChanged();
            }
        }

        public bool IsDataAvailable
        {
            get => m_IsDataAvailable;
            set
            {
                m_IsDataAvailable = value;
                RaisePropertyChanged(nameof(IsDataAvailable));
            }
        }

        public Action RefreshContent { get; set; }

        public string Header
        {
            get => m_Header;
            set
            {
                m_Header = value;
                RaisePropertyChanged(nameof(Header));
            }
        }

        public UIElement UIElement
        {
            get => m_Element;
            set
            {
                m_Element = value;
                RaisePropertyChanged(nameof(UIElement));
            }
        }

        public Func<UIElement> GenerateUIElement { get; set; }

        public void SignalNewDataAvailable()
        {
            // The guard skips a PropertyChanged when the flag is already true, but
            // NewDataAvailable still fires on every call, so listeners hear of each new batch.
            if (!IsDataAvailable)
            {
                IsDataAvailable = true;
            }
            RaiseDataAvailable();
        }

        /// <summary>
        /// Only the IsDataAvailable PropertyChanged is raised here; no matching event is sent.
        /// </summary>
        public void SignalDataNotAvailable()
        {
            IsDataAvailable = false;
        }

        private void RaisePropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        private void RaiseDataAvailable()
        {
            NewDataAvailable?.Invoke(this, EventArgs.Empty);
        }

        private void RaiseIsVisibleChanged()
        {
            IsVisibleChanged?.Invoke(this, EventArgs.Empty);
        }
    }
}
