/*
 * Gathers the ten configuration sections into one object whose constructor creates an instance of
 * each, so a new configuration has no null sections.
 */
namespace SelnoTix.Business.Configuration.Model
{
    public class PPS8Configuration
    {
        public CurrencySettings Currencies { get; set; }
        public RaimPredictionSettings RaimPrediction { get; set; }
        public RiskAssessmentSettings RiskAssessment { get; set; }
        public FuelPriceSettings FuelPrices { get; set; }
        public FeaturesSettings Features { get; set; }
        public DocumentLayoutSettings DocumentLayouts { get; set; }
        public FlightAgendaSettings FlightAgenda { get; set; }
        public PrintingSettings Printing { get; set; }
        public StamDataSettings StamData { get; set; }
        public ScheduledFlightPlanningSettings ScheduledFlightPlanning { get; set; }

        /// <summary>
        /// Every section is non-null right after construction. The setters are public, though, so a
        /// section may later be replaced, including with null.
        /// </summary>
        public PPS8Configuration()
        {
            RaimPrediction = new RaimPredictionSettings();
            RiskAssessment = new RiskAssessmentSettings();
            FuelPrices = new FuelPriceSettings();
            Features = new FeaturesSettings();
            DocumentLayouts = new DocumentLayoutSettings();
            FlightAgenda = new FlightAgendaSettings();
            Printing = new PrintingSettings();
            StamData = new StamDataSettings();
            Currencies = new CurrencySettings();
            ScheduledFlightPlanning = new ScheduledFlightPlanningSettings();
        }
    }
}
