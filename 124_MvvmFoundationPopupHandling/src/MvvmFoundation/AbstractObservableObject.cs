using System.ComponentModel;

namespace MvvmFoundation
{
    /// <summary>
    /// In-house MvvmFoundation framework: base of bindable objects.
    /// </summary>
    public abstract class AbstractObservableObject : INotifyPropertyChanged
    {
        public event PropertyChangedEventHandler PropertyChanged;

        protected void RaisePropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
