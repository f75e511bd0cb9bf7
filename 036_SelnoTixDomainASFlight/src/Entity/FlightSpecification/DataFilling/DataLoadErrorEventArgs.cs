/*
 * Carries an error description and the kind of filler data that failed to load.
 */
namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
    public class DataLoadErrorEventArgs
    {
        public string ErrorDescription { get; set; }

        public FillerDataTypes DataType { get; set; }
    }
}
