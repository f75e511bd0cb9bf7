namespace SelnoTix.FlightPlanning.Enums
{
    /// <summary>
    /// Enumeration of DispatchState additions. Used to determine if flight can be dispatched as
    /// we need to get some additional information about that (OFP-18358).
    /// </summary>
    public enum ECanDispatchStatus
    {
        /// <summary>
        /// Members after NotSet are numbered implicitly, so inserting or reordering entries changes
        /// the numeric value of every later status.
        /// </summary>
        NotSet = 0,
        IsOfflineMode,
        AircraftNotConfigured,
        NoFlightlog,
        FlightIsInvalid,
        FlightSpecificationIsInvalid,
        IsReclearanceFlight,
        IsAwaitingFlightCalculation,
        IsAwaitingGridMoraCalculation,
        IsAwaitingPDPPointCalculation,
        MinimumRequiredFuelNotMet,
        CenterOfGravityIsOutsideEnvelope,
        FlightRouteNotSet,
        PilotNotSet,
        FLTNumberNotSet,
        ATCTypeOfFlightNotSet,
        RunwayAnalysisWarning,
        EnrouteTerrainAnalysisWarning,
        MelWarning,
        RequiredAdditionalFuelWarning,
        OutsideAirTemperatureWarning,
        DestinationRouteDistanceInvalid,
        PDPPointNotSet,
        PDPRouteNotSet,
        PDPFuelPackageNotSet,
        PDPTimePackageNotSet,
        GridMoraWarning,
        CopyOfFlightWithNoneChangedUniqueValues,
        /// <summary>
        /// This status is used for a warning alert and the description converter gives it no text
        /// of its own.
        /// </summary>
        SignatureWarning, // can be used for warning quick announce alert
        TripPackageIsMissingFromFlightLog,
        FuelPackageIsMissingFromTripPackage,
        ATCItem18NotValid,
    }
}
