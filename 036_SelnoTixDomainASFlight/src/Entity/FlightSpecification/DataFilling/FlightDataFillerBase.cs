/*
 * Common base for the flight-specification fillers. A subclass sets FunctionType in its
 * constructor to report its stage, which stays None if it does not. It implements FillData and
 * reports load problems through OnDataLoadError, which raises DataLoadError.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
    public abstract class FlightDataFillerBase : IFlightDataFiller
    {
        protected FillerFunctionTypes FunctionType = FillerFunctionTypes.None;
        public FillerFunctionTypes FillerFunctionType 
        {
            get 
            {
                return FunctionType;
            }
        }
        
        public IEFlightDataFillerHandler SpecialDataHandler { get; set; }

        public event FillerDataLoadingErrorHandler DataLoadError;

        protected virtual void OnDataLoadError(FillerDataTypes dataType, string message)
        {
            // With no subscribers the error is dropped silently, and no event args are created.
            if (DataLoadError != null)
            {
                DataLoadError(this, new FillingErrorEventArgs() { DataType = dataType, Message = message });
            }
        }

        public abstract void FillData(IEFlightSpecification flightSpec, IFlightLog flightLog);
    }

    /// <summary>
    /// Carries the kind of data that failed and a readable message to DataLoadError handlers.
    /// </summary>
    public class FillingErrorEventArgs
    {
        public FillerDataTypes DataType { get; set; }
        public string Message { get; set; }
    }

}
