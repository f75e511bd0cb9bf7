/*
 * Code-behind for the airports view that keeps the SID/STAR map in step with its view model. When
 * the view model raises its best-view event, the map moves to that view. Each time the DataContext
 * changes, the handler is moved from the old view model to the new one, a base map layer from the
 * user's map URL settings is added, and a FIR layer is added if the settings enable it by default.
 */
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.UIUtilities.Map;
using ConfigurationUtilities;
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.Map;

namespace NavDatabaseViewer
{
    public partial class AirportsControl
    {
        public AirportsControl()
        {
            InitializeComponent();
            // Hooks the event if a view model is already the DataContext right after
            // InitializeComponent.
            var model = DataContext as AirportsViewModel;
            if (model != null)
            {
                model.SIDSTARBestViewChanged += model_SIDSTARBestViewChanged;
            }

            sidStarMap.Provider.SetMapSource("Telerik.Windows.Controls.Map.OpenStreetHumanitarianSource");
        }

        void model_SIDSTARBestViewChanged(object sender, BestViewEventArgs e)
        {
            sidStarMap.SetView(e.BestView);
        }
        

        /// <summary>
        /// Runs when the DataContext is replaced and moves the event handler from the old view
        /// model to the new one.
        /// </summary>
        private void AirportsControl_OnDataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            var oldViewModel = e.OldValue as AirportsViewModel;
            if (oldViewModel != null)
            {
                oldViewModel.SIDSTARBestViewChanged -= model_SIDSTARBestViewChanged;
            }

            var viewModel = DataContext as AirportsViewModel;
            if (viewModel != null)
            {
                // The map URLs come from settings for the view model's user.
                IMapUrlSettings mapUrlSettings = ConfigurationHelper.GetMapUrlSettings(viewModel.User);

                // Add base map.
                var map = new MapBoxProvider(mapUrlSettings.MapUIrl, 8);
                sidStarMap.Providers.Add(map);

                // Add FIR map if configured by default.
                if (mapUrlSettings.DefaultShowFIRMap)
                {
                    var firMap = new MapBoxProvider(mapUrlSettings.FIRMapUrl, 8);
                    sidStarMap.Providers.Add(firMap);
                }

                // Removing before adding keeps just one subscription, even if the constructor
                // already hooked the same view model.
                viewModel.SIDSTARBestViewChanged -= model_SIDSTARBestViewChanged;
                viewModel.SIDSTARBestViewChanged += model_SIDSTARBestViewChanged;
            }

        }
    }
}
