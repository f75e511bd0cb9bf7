using System;
using System.Windows;
using AvalonWizard;
using UI.PPS8SettingsMigrationTool.ViewModel;

namespace UI.PPS8SettingsMigrationTool
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow
    {
        public MainWindow()
        {
            InitializeComponent();

            // Reads App.xmlConfigPath, which Application_Startup has already filled in.
            var viewModel = new MainViewModel(App.xmlConfigPath);
            // Finishing the wizard reuses the cancel handler, so both paths close the window.
            viewModel.Finished += AvalonWizardMVVMTextWizard_Cancelled;
            DataContext = viewModel;
        }

        private void AvalonWizardMVVMTextWizard_Cancelled(object sender, EventArgs e)
        {
            Close();
        }

        private void AvalonWizardMVVMTextWizard_OnCurrentPageChanged(object sender, CurrentPageChangedEventArgs e)
        {
            // Forwarding is skipped whenever DataContext is not a MainViewModel.
            if (!(DataContext is MainViewModel mainViewModel))
            {
                return;
            }

            mainViewModel.OnCurrentPageChanged(sender, e);
        }
    }
}
