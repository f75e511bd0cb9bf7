/*
 * Hosts the PDP planning control, and on a double click of a PDP point shows the route view
 * model's latest PDP calculation log in Notepad.
 */
using System.Diagnostics;
using System.IO;
using System.Windows.Controls;
using System.Windows.Input;
using SelnoTix.FlightPlanning.ViewModel;
using SelnoTix.UIUtilities;

namespace SelnoTix.FlightPlanning.View
{
	public partial class PDPPlanningView : UserControl
	{
		public PDPPlanningView()
		{
			this.InitializeComponent();
		}

		/// <summary>
		/// Executes on PDP point double click.
		/// </summary>
		private void PDPPoint_OnMouseDoubleClick(object sender, MouseButtonEventArgs e)
		{
			// Does nothing unless the DataContext is a RouteViewModel. Each double click writes
			// the log to a new temporary file and opens that file.
			var routeViewModel = DataContext as RouteViewModel;
			if (routeViewModel != null)
			{

				var tempFileName = Path.GetTempFileName();
				File.WriteAllText(tempFileName, routeViewModel.LatestPDPCalculationLog);
				Process.Start("Notepad.exe", tempFileName);
			}

		}
	}
}
