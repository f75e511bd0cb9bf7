// Stand-in for the AvalonWizard WPF wizard control (assembly AvalonWizard), which NuGet does not serve here:
// only the members that 134 and 141 use. The wizard is an ItemsControl whose items are its pages (a view
// model item gets a WizardPage container with the item as its DataContext); one page is current at a time.
using System;
using System.Windows;
using System.Windows.Controls;

namespace AvalonWizard
{
    public class WizardPage : ContentControl
    {
    }

    public class CurrentPageChangedEventArgs : RoutedEventArgs
    {
        public CurrentPageChangedEventArgs(WizardPage oldPage, WizardPage newPage)
        {
            OldPage = oldPage;
            NewPage = newPage;
        }

        public WizardPage OldPage { get; }

        public WizardPage NewPage { get; }
    }

    public class Wizard : ItemsControl
    {
        private int m_CurrentIndex = -1;

        public event EventHandler Cancelled;

        public event EventHandler Finished;

        public event EventHandler<CurrentPageChangedEventArgs> CurrentPageChanged;

        public WizardPage CurrentPage
        {
            get { return m_CurrentIndex < 0 ? null : PageAt(m_CurrentIndex); }
        }

        protected override DependencyObject GetContainerForItemOverride()
        {
            return new WizardPage();
        }

        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            return item is WizardPage;
        }

        protected override void OnItemsChanged(System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            base.OnItemsChanged(e);
            if (m_CurrentIndex < 0 && Items.Count > 0)
            {
                MoveTo(0);
            }
        }

        /// <summary>Goes to the next page; on the last page the wizard is finished.</summary>
        public void NextPage()
        {
            if (m_CurrentIndex + 1 < Items.Count)
            {
                MoveTo(m_CurrentIndex + 1);
            }
            else
            {
                Finished?.Invoke(this, EventArgs.Empty);
            }
        }

        public void Cancel()
        {
            Cancelled?.Invoke(this, EventArgs.Empty);
        }

        private WizardPage PageAt(int index)
        {
            return Items[index] as WizardPage ?? ItemContainerGenerator.ContainerFromIndex(index) as WizardPage
                   ?? new WizardPage { DataContext = Items[index], Content = Items[index] };
        }

        private void MoveTo(int index)
        {
            WizardPage oldPage = CurrentPage;
            m_CurrentIndex = index;
            WizardPage newPage = CurrentPage;
            for (int i = 0; i < Items.Count; i++)
            {
                if (ItemContainerGenerator.ContainerFromIndex(i) is UIElement page)
                {
                    page.Visibility = i == index ? Visibility.Visible : Visibility.Collapsed;
                }
            }
            CurrentPageChanged?.Invoke(this, new CurrentPageChangedEventArgs(oldPage, newPage));
        }
    }
}
