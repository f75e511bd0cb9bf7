/*
 * Hosts the navaid map and moves it to whatever rectangle the navaid view model reports. When a
 * NavaidsViewModel becomes the DataContext, providers are built from the user's map URL settings
 * and added to the map, and the control subscribes to the model's best-view event. Each
 * DataContext change first unsubscribes from the model it replaces.
 */
using SelnoTix.UIUtilities.Map;
using ConfigurationUtilities;
using Telerik.Windows.Controls.Map;

namespace NavDatabaseViewer
{
    using System.Windows;
    using System.Windows.Controls;

    /// <summary>
    /// Interaction logic for NavaidsControl.xaml
    /// </summary>
    public partial class NavaidsControl : UserControl
    {
        public NavaidsControl()
        {
            this.InitializeComponent();
            // A DataContext that is not a NavaidsViewModel gives null here, and subscribing then
            // waits for NavaidsControl_OnDataContextChanged.
            var _model = DataContext as NavaidsViewModel;

            if (_model != null)
            {
                _model.NavaidBestViewChanged += this.model_NavaidBestViewChanged;
            }

            this.navaidMap.Provider.SetMapSource("Telerik.Windows.Controls.Map.OpenStreetHumanitarianSource");
        }

        private void model_NavaidBestViewChanged(object sender, BestViewEventArgs e)
        {
            this.navaidMap.SetView(e.BestView);
        }

        private void NavaidsControl_OnDataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            var oldModel = e.OldValue as NavaidsViewModel;
            if (oldModel != null)
            {
                // This keeps a replaced view model from still moving this map.
                oldModel.NavaidBestViewChanged -= this.model_NavaidBestViewChanged;
            }

            var _model = DataContext as NavaidsViewModel;

            if (_model != null)
            {
                var mapSetting = ConfigurationHelper.GetMapUrlSettings(_model.User);
                var provider = new MapBoxProvider(mapSetting.MapUIrl, 8);
                this.navaidMap.Providers.Add(provider);
                // The FIR layer is shown only when the user's settings enable it by default.
                if (mapSetting.DefaultShowFIRMap)
                {
                    var firMapBoxProvider = new MapBoxProvider(mapSetting.FIRMapUrl, 8);
                    this.navaidMap.Providers.Add(firMapBoxProvider);
                }
                
                // Removing first means the handler stays attached once even if the constructor
                // already subscribed to this model.
                _model.NavaidBestViewChanged -= this.model_NavaidBestViewChanged;
                _model.NavaidBestViewChanged += this.model_NavaidBestViewChanged;
            }
        }
    }
}
