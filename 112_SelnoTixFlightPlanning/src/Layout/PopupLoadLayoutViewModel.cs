/*
 * Backs a popup for picking one of several layouts. The host assigns Layouts, calls
 * BuildUpViewModel to preselect a layout, and listens to Closing. The cancel command raises
 * Closing with Cancelled and no layout. The confirm command is enabled only while a layout is
 * selected, and raises Closing with Confirmed and that layout.
 */
using System.Linq;
using SelnoTix.FlightPlanning.Layout.DataModel;
using SelnoTix.FlightPlanning.Layout.Delegates;
using SelnoTix.FlightPlanning.Layout.Resources;
using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;

namespace SelnoTix.FlightPlanning.Layout
{
	/// <summary>
	/// View model for view "Load Layout" popup.
	/// </summary>
	public class PopupLoadLayoutViewModel : ObservableObject
	{
		private ILayout _selectedLayout;
		private ILayout[] _layouts;

		public string Title
		{
			get { return TextResources.Load; }
		}

		public event PopupLoadLayoutClosingEventDelegate Closing;


		public ILayout SelectedLayout
		{
			get { return _selectedLayout; }
			set { Set(() => SelectedLayout, ref _selectedLayout, value); }
		}

		public ILayout[] Layouts { get { return _layouts; } set { Set(() => Layouts, ref _layouts, value); } }


		public void BuildUpViewModel()
		{
			// Preselects the layout with the latest LatestActivation. First throws if Layouts is
			// empty, and a null Layouts throws too. On ties the earlier array entry wins, because
			// OrderByDescending keeps equal keys in their original order.
			SelectedLayout = Layouts.OrderByDescending(x=>x.LatestActivation).First();
		}

		#region CommandCancelAndClose: RelayCommand

		public RelayCommand CommandCancelAndClose { get { return new RelayCommand(CommandCancelAndCloseExecute, CommandCancelAndCloseCanExecute); } }

		private bool CommandCancelAndCloseCanExecute()
		{
			return true;
		}

		private void CommandCancelAndCloseExecute()
		{
			if (Closing != null)
			{
				Closing(EPopupResult.Cancelled, null);
			}
		}

		#endregion

		#region CommandConfirmAndClose: RelayCommand

		public RelayCommand CommandConfirmAndClose { get { return new RelayCommand(CommandConfirmAndCloseExecute, CommandConfirmAndCloseCanExecute); } }

		private bool CommandConfirmAndCloseCanExecute()
		{
			return SelectedLayout != null;
		}

		private void CommandConfirmAndCloseExecute()
		{
			if (Closing != null)
			{
				Closing(EPopupResult.Confirmed, SelectedLayout);
			}
		}

		#endregion

	
	}
}
