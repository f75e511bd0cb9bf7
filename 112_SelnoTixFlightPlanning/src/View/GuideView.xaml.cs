/*
 * Code-behind for a user control that only loads its XAML.
 */
using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.View
{
	public partial class GuideView : UserControl
	{
		public GuideView()
		{
			this.InitializeComponent();
		}
	}
}
