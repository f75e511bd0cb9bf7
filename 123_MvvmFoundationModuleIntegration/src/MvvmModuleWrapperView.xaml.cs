/*
 * Code-behind for the view that wraps a module. It binds the given wrapper view model as
 * DataContext and keeps the exit handler for the hosting code to read.
 */
using System.Windows;
using System.Windows.Controls;
using SelnoTix.UIInfrastructure.Interfaces;
using SelnoTix.FlightPlanningViewBaseClasses;
using MvvmFoundation;


namespace MvvmFoundation.ModuleIntegration
{
    /// <summary>
    /// Interaction logic for MvvmModuleWrapperView.xaml
    /// </summary>
    public partial class MvvmModuleWrapperView : UserControl
    {
        /// <summary>
        /// Set only in the constructor.
        /// </summary>
        public ExitHandler ExitHandler { get; private set; }
        public MvvmModuleWrapperView(MvvmModuleWrapperViewModel wrapperViewModel, ExitHandler exitHandler)
        {
            InitializeComponent();
            DataContext = wrapperViewModel;
            ExitHandler = exitHandler;
        }
    }
}
