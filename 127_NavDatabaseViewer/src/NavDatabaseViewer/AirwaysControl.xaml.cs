/*
 * Hosts the airway map and keeps its view in step with the airway view model. When an
 * AirwaysViewModel becomes the DataContext, map providers built from that user's map URL settings
 * are added, and the control subscribes to the model's best-view event; the handler moves the map
 * to the rectangle the model sends. On each DataContext change the previous model is unsubscribed
 * first.
 */
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.UIUtilities.Map;
using ConfigurationUtilities;
using Telerik.Windows.Controls.Map;

namespace NavDatabaseViewer
{
    using System.Windows;
    using System.Windows.Controls;

    /// <summary>
    /// Interaction logic for AirwaysControl.xaml
    /// </summary>
    public partial class AirwaysControl : UserControl
    {
        public AirwaysControl()
        {
            this.InitializeComponent();
            // The as-cast yields null when the DataContext is not an AirwaysViewModel, and
            // subscribing is then left to AirwaysControl_OnDataContextChanged.
            var _model = DataContext as AirwaysViewModel;

            if (_model != null)
            {
                _model.AirwaysBestViewChanged += this.model_AirwaysBestViewChanged;
            }

            this.airwayMap.Provider.SetMapSource("Telerik.Windows.Controls.Map.OpenStreetHumanitarianSource");
        }

        private void model_AirwaysBestViewChanged(object sender, BestViewEventArgs e)
        {
            this.airwayMap.SetView(e.BestView);
        }

        private void AirwaysControl_OnDataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            var oldModel = e.OldValue as AirwaysViewModel;
            if (oldModel != null)
            {
                // Detaching here stops a replaced view model from still moving this map.
                oldModel.AirwaysBestViewChanged -= this.model_AirwaysBestViewChanged;
            }

            var _model = DataContext as AirwaysViewModel;

            if (_model != null)
            {
                var mapSetting = ConfigurationHelper.GetMapUrlSettings(_model.User);
                var provider = new MapBoxProvider(mapSetting.MapUIrl, 8);
                this.airwayMap.Providers.Add(provider);
                // The FIR layer is added only when the user's settings turn it on by default.
                if (mapSetting.DefaultShowFIRMap)
                {
                    var firMapBoxProvider = new MapBoxProvider(mapSetting.FIRMapUrl, 8);
                    this.airwayMap.Providers.Add(firMapBoxProvider);
                }
                
                // Removing before adding keeps a single subscription even if the constructor
                // already attached this handler to the same model.
                _model.AirwaysBestViewChanged -= this.model_AirwaysBestViewChanged;
                _model.AirwaysBestViewChanged += this.model_AirwaysBestViewChanged;
            }
        }
    }
}
