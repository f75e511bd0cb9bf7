/*
 * Code-behind for a user control that exposes a command to clear the row selection of its data
 * grid. The command is created on first access and reports it can run only while at least one row
 * is selected.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace SelnoTix.FlightPlanning.View
{
    /// <summary>
    /// Interaction logic for BorderIntersectionView.xaml
    /// </summary>
    public partial class BorderIntersectionView : UserControl
    {
        //Class fields
        private GalaSoft.MvvmLight.Command.RelayCommand m_ClearSelectedItemsCommand = null;
        public BorderIntersectionView()
        {
            InitializeComponent();            
        }
        public GalaSoft.MvvmLight.Command.RelayCommand ClearSelectedItemsCommand
        {
            get
            {
                // Creating it once keeps one command instance, so every read returns the same
                // object.
                if (m_ClearSelectedItemsCommand == null)
                {
                    m_ClearSelectedItemsCommand = new GalaSoft.MvvmLight.Command.RelayCommand(ClearSelectedItems, ClearSelectedItems_CanExecute);
                }
                return m_ClearSelectedItemsCommand;
            }
        }
        private void ClearSelectedItems()
        {
            BorderIntersectionItemsDataGrid.SelectedItems.Clear();
        }
        private bool ClearSelectedItems_CanExecute()
        {
            // With zero selected rows this returns false, so the command reports it cannot run.
            return (BorderIntersectionItemsDataGrid.SelectedItems.Count > 0);
        }
    }
}
