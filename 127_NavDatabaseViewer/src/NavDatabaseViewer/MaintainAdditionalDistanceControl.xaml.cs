namespace NavDatabaseViewer
{
	using System.Windows.Controls;

	/// <summary>
	/// Interaction logic for MaintainAdditionalDistanceControl.xaml
	/// </summary>
	public partial class MaintainAdditionalDistanceControl : UserControl
	{
		/// <summary>
		/// Holds only the AdditionalDistanceTextBox from the XAML; there is no logic behind it
		/// here.
		/// </summary>
		public MaintainAdditionalDistanceControl()
		{
			this.InitializeComponent();
		}
	}
}
