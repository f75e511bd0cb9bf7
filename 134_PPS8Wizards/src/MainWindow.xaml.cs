/*
 * Builds the main wizard window: it registers the control panel web service factory, creates the
 * view model from the configured XML path, binds the wizard control to the view model's pages and
 * finish command, and closes the window when the view model raises Finished.
 */
using SelnoTix.Foundation.ASWebServices;
using PPS8Wizards.ViewModel;
using System;
using System.Windows;

namespace PPS8Wizards
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : Window
    {
        public MainWindow()
        {
            InitializeComponent();
            
            InitializeWebServiceFactories();

            MainViewModel viewModel = new MainViewModel(App.xmlConfigPath);
            // The handler named Cancelled is attached to the Finished event, so the window closes
            // once the wizard finishes.
            viewModel.Finished += new EventHandler(AvalonWizardMVVMTextWizard_Cancelled);            
            this.DataContext = viewModel;
            MVVMWizard.WizardBinding.Attach(AvalonWizardMVVMTextWizard, viewModel.WizardPages, viewModel.FinishCommand);
        }

        private void InitializeWebServiceFactories()
        {
            // Registration passes a null argument.
            WebServiceFactoryFacade.RegisterControlPanelService((string)null);          
            
        }        

        void AvalonWizardMVVMTextWizard_Cancelled(object sender, EventArgs e)
        {            
            this.Close();            
        }

    }
}
