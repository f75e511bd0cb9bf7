/*
 * Code-behind for a user control that adds one boolean dependency property, IsLandingAnalysis,
 * which defaults to false and can be set or bound from XAML.
 */
using System.Windows;
using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.View.RunwayAnalysis
{
    /// <summary>
    /// Interaction logic for RunwayAnalysisView.xaml
    /// </summary>
    public partial class RunwayAnalysisView : UserControl
    {
        public static readonly DependencyProperty IsLandingAnalysisProperty
            = DependencyProperty.Register(
                name: nameof(IsLandingAnalysis),
                propertyType: typeof(bool),
                ownerType: typeof(RunwayAnalysisView),
                typeMetadata: new PropertyMetadata(defaultValue: false));

        public RunwayAnalysisView()
        {
            InitializeComponent();
        }

        public bool IsLandingAnalysis
        {
            // The wrapper only forwards to GetValue and SetValue. WPF bindings bypass it, so logic
            // added here would not run when XAML sets the value.
            get => (bool)GetValue(IsLandingAnalysisProperty);
            set => SetValue(IsLandingAnalysisProperty, value);
        }
    }
}
