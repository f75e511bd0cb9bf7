using SelnoTix.UIUtilities.TelerikExtensions;
using System.IO;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

namespace SelnoTix.FlightList
{
	public partial class FlightList : UserControl
	{
		private RadGridViewSettings RadGridViewSettings { get; }

		public FlightList()
		{
			this.InitializeComponent();

			// apply columns settings
			string defaultGridViewSettings = GetResourceText("FlightListViewGrid.xml");
			var radGridViewSettings = new RadGridViewSettings(this, this.FlightListViewGrid, defaultGridViewSettings,
				this.Name);
			// Subscribed before the property is set, so a load raised later applies the identifier
			// column visibility.
			radGridViewSettings.GridViewSettingsLoaded += HandleGridViewSettingsLoaded;
			this.RadGridViewSettings = radGridViewSettings;
		}

		/// <summary>
		/// Gets the text of the specified resource name in the Resources folder.
		/// </summary>
		/// <param name="resourceFileName">Name of the resource file.</param>
		private string GetResourceText(string resourceFileName)
		{
			string resourceText = string.Empty;
			// The resource name is the default namespace plus the Resources folder path; a missing
			// resource yields an empty string rather than an exception.
			using (Stream stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(
				"SelnoTix.FlightList.Resources." + resourceFileName))
			{
				if (stream == null)
				{
					return string.Empty;
				}

				using (StreamReader reader = new StreamReader(stream))
				{
					resourceText = reader.ReadToEnd();
				}
			}
			return resourceText;
		}

		/// <summary>
		/// Handles the grid view settings are loaded.
		/// </summary>
		private void HandleGridViewSettingsLoaded(RadGridViewSettings settings)
		{
			FlightListViewModel flightListViewModel = this.DataContext as FlightListViewModel;
			if (flightListViewModel != null)
			{
				// The results are not used; each call only forces the column's visibility to the
				// view model's flag. Nothing happens until the DataContext is a
				// FlightListViewModel.
				bool isUrfIdVisibilityModified = settings.OverwriteColumnVisibility(
					$"{nameof(flightListViewModel.URFIdUniqueName)}", flightListViewModel.IsURFIdVisible);
				bool isUrfMilitaryIdVisibilityModified =
					settings.OverwriteColumnVisibility(
						$"{nameof(flightListViewModel.MilitaryIdUniqueName)}",
						flightListViewModel.IsURFMilitaryIdVisible);
				bool isCommercialFlightNumberVisibilityModified = settings.OverwriteColumnVisibility(
					$"{nameof(flightListViewModel.CommercialFlightNumberUniqueName)}",
					flightListViewModel.IsCommercialFlightNumberVisible);
			}
		}

		private void RadGridView_MouseRightButtonUp(object sender, MouseButtonEventArgs e)
		{
			/// Preselect the row, when one clicks, right-clicks, on an unselected row.
			/// This implies a selection change, before the content menu with the row as target is opened.
			FrameworkElement sourceElement = e.OriginalSource as FrameworkElement;
			// Only clicks landing on a cell's TextBlock preselect a row; clicks on borders or
			// empty space leave the selection unchanged.
			if (sourceElement is TextBlock)
			{
				GridViewRow row = sourceElement.ParentOfType<GridViewRow>();
				if (row != null)
				{
					row.IsSelected = true;
				}
			}
		}

		private void ResetColumns_Click(object sender, RoutedEventArgs e)
		{
			this.RadGridViewSettings.ResetToDefaultState();
			// Reset restores the stored defaults, which would show or hide the identifier columns
			// as the defaults say; re-applying the view model's visibility flags keeps the
			// configured identifier columns as set.
			this.HandleGridViewSettingsLoaded(this.RadGridViewSettings);
		}
	}
}
