using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;

namespace SelnoTix.EtopsAreaManager
{
    /// <summary>
    /// The ETOPS area manager's view (written from the view model's bindings): the area list, the edited area's name and
    /// its airports. The name box takes the focus when the view model asks for it (IsAreaNameFocused).
    /// </summary>
    public partial class EtopsAreaView : UserControl
    {
        public EtopsAreaView()
        {
            InitializeComponent();
            DataContextChanged += (s, e) =>
            {
                if (e.OldValue is INotifyPropertyChanged old) old.PropertyChanged -= ViewModelPropertyChanged;
                if (e.NewValue is INotifyPropertyChanged vm) vm.PropertyChanged += ViewModelPropertyChanged;
            };
        }

        private void ViewModelPropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            var viewModel = (EtopsAreaViewModel)sender;
            if (e.PropertyName == nameof(EtopsAreaViewModel.IsAreaNameFocused) && viewModel.IsAreaNameFocused)
            {
                AreaName.Focus();
                viewModel.IsAreaNameFocused = false;
            }
        }
    }
}
