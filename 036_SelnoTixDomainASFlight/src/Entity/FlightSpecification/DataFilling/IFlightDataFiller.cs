using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
    #region Delegates

    public delegate void FillerDataLoadingErrorHandler( object sender, FillingErrorEventArgs args );

    #endregion

    #region Enums

    /// <summary>
    /// Values from AddInfo onward are numbered implicitly, so AircraftSettings is 4 and
    /// ChangeAircraftSettings is 19; inserting a member renumbers every later one.
    /// </summary>
    public enum FillerDataTypes : int
    {
        AircraftConfiguration = 1,
        AddInfo = 2,
        Adequate = 3,
        AircraftSettings,
        AptData,
        CallSign,
        Crew,
        Email,
        EnrouteAlternate,
        Fuel,
        StandardAlternate,
        FuelPolicy,
        FuelRules,
        Taxi,
        ATCRemark,
        Mainlog,
        Mel,
        FuelStatistics,
        ChangeAircraftSettings,
        CSVDataFiller,
        FlightRouteFiller,
        ATCRemarksFiller = ATCRemark,
        CalculatedDataFiller = Mainlog,
        CruiseProfiles = ChangeAircraftSettings,
        ERAHandler = EnrouteAlternate,
        OFPFuel = Fuel,
        SelectableAirports = AptData,
    }

    /// <summary>
    /// None is 1, so a default-initialised value of this type is 0 and matches no named member.
    /// </summary>
    public enum FillerFunctionTypes : int
    {
        None = 1,
        Pre,
        Post,
        Manual
    }
    #endregion

    /// <summary>
    /// Represents a class that is responsible of filling a fltfile with data.
    /// </summary>
    public interface IFlightDataFiller
    {
        #region Events

        /// <summary>
        /// Represents an event that is fired when data can not be filled in a fltfile with data.
        /// </summary>
        event FillerDataLoadingErrorHandler DataLoadError;

        #endregion

        #region Properties

        FillerFunctionTypes FillerFunctionType { get; }

        #endregion

        #region Methods

        /// <summary>
        /// Fills a specification with data. The data instantiated depends on the class carrying
        /// out the concrete task.
        /// </summary>
        void FillData( IEFlightSpecification flightSpec, IFlightLog flightLog );
        #endregion
    }
}
