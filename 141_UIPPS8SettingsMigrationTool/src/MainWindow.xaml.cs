/*
 * Main wizard window. Its constructor builds a MainViewModel from the path App chose at startup,
 * binds the pages and finish command to the AvalonWizard control, and closes the window when the
 * view model raises Finished. Once loaded, it asks the preparation page whether the UI should be
 * shown, and it forwards page changes to the view model so the page now on screen gets activated.
 */
using System;
using System.Linq;
using System.Windows;
using AvalonWizard;
using UI.PPS8SettingsMigrationTool.ViewModel;
using UI.PPS8SettingsMigrationTool.ViewModel.WizardPages;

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

            var viewModel = new MainViewModel(App.xmlConfigPath);
            // FinishCommand raises Finished, so finishing the wizard closes the window through the
            // same handler as cancelling.
            viewModel.Finished += AvalonWizardMVVMTextWizard_Cancelled;
            DataContext = viewModel;
            MVVMWizard.WizardBinding.Attach(AvalonWizardMVVMTextWizard, viewModel.WizardPages, viewModel.FinishCommand);
            // Prepare runs only after the window has loaded, by which point the wizard binding
            // above is already attached.
            Loaded += (sender, e) => Prepare(viewModel);
        }

        /// <summary>
        /// The preparation page checks the accounts first: with nothing to migrate the tool closes,
        /// else the wizard goes on to the next page.
        /// </summary>
        private void Prepare(MainViewModel viewModel)
        {
            var preparationPage = viewModel.WizardPages?.OfType<PreparationPageViewModel>().FirstOrDefault();
            if (preparationPage == null)
            {
                // If no preparation page was configured, or the config failed and the page list is
                // empty, the window stays open and nothing is advanced.
                return;
            }
            if (preparationPage.ShouldShowUI())
            {
                preparationPage.GotoNextStep();
            }
            else
            {
                Close();
            }
        }

        private void AvalonWizardMVVMTextWizard_Cancelled(object sender, EventArgs e)
        {
            Close();
        }

        private void AvalonWizardMVVMTextWizard_OnCurrentPageChanged(object sender, CurrentPageChangedEventArgs e)
        {
            // Page changes are ignored if DataContext no longer holds a MainViewModel.
            if (!(DataContext is MainViewModel mainViewModel))
            {
                return;
            }

            mainViewModel.OnCurrentPageChanged(sender, e);
        }
    }
}
