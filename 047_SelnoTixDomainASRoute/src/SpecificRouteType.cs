namespace SelnoTix.Domain.ASRoute
{
    /// <summary>
    /// The role of a route in a flight (EFlightRoute.SpecificRuteType, DraftRoute). No file of this
    /// part names a value; the values come in with the parts that set them (ASFlight, the flight data controller, FlightPlanning, the route data controllers).
    /// </summary>
    public enum SpecificRouteType
    {
        _Uninitialized = 0,
        Alternate1 = 1,
        Alternate2 = 2,
        TakeOffAlternate = 3,
        DaltRoute = 6,
        DepartureToDestination = 8,
        DepartureToDestinationReversed = 9,
        Destination = 10,
        DestinationToAlternate = 13,
        OATCr = 14,
        PDP = 15,
        StandardRoute = 16,
        Normal = 17,
        CheapestAlternateRoute1,
        CheapestAlternateRoute2,
        CheapestRouteToDestination,
        StandardAlternate,
        StandardAlternateRoute,
        // the reclearance-in-flight leg (FlightPlanning's route view)
        RCFRoute,
        Alt1 = Alternate1,
        Alt2 = Alternate2,
        TakeoffAlternateRoute = TakeOffAlternate,
        Dalternate = DaltRoute,
        PrimaryRoute = DepartureToDestination,
        // ASFlight's flight (FlightRouteExtensionMethods) names the legs of the route data controllers so
        DepartureRoute = Destination,
        DestinationRoute = Alternate1,
        DestinationAlternateRoute = Alternate2,
        BADA = TakeOffAlternate,
        DCTDepartureRoute = PDP,
        // FlightPlanning's flight and route views (a changed runway names the leg whose routes it updates)
        Original = Destination,
        Alt1LandingRoute = Alternate1,
        Alt2LandingRoute = Alternate2,
        DaltLandingRoute = TakeOffAlternate,
        DepartureAlternate = TakeOffAlternate,
        Takeoff = TakeOffAlternate,
        Alternative1 = Alternate1,
        Alternative2 = Alternate2,
        PDPRoute = PDP,
        RCFDestination = RCFRoute,
    }
}
