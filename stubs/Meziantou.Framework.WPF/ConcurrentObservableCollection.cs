// Stand-in for Meziantou.Framework.WPF's ConcurrentObservableCollection<T>, which NuGet does not serve
// here: only the members that the suite calls. Any thread may change it; the change reaches bound
// views on the thread of the application's dispatcher.
using System;
using System.Collections.ObjectModel;
using System.Windows;

namespace Meziantou.Framework.WPF.Collections
{
    public class ConcurrentObservableCollection<T> : ObservableCollection<T>
    {
        private readonly object _lock = new object();

        protected override void InsertItem(int index, T item)
        {
            OnDispatcher(() => base.InsertItem(index, item));
        }

        protected override void RemoveItem(int index)
        {
            OnDispatcher(() => base.RemoveItem(index));
        }

        protected override void SetItem(int index, T item)
        {
            OnDispatcher(() => base.SetItem(index, item));
        }

        protected override void ClearItems()
        {
            OnDispatcher(() => base.ClearItems());
        }

        private void OnDispatcher(Action change)
        {
            var dispatcher = Application.Current?.Dispatcher;
            lock (_lock)
            {
                if (dispatcher == null || dispatcher.CheckAccess())
                {
                    change();
                }
                else
                {
                    dispatcher.Invoke(change);
                }
            }
        }
    }
}
