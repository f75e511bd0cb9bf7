    /*
     * Groups an alternate route's waypoints, status string, target airport identification, route
     * summary and extra element content.
     */
    namespace SelnoTix.Domain.BelvaTo
{
    public struct AlternateRouteData
    {
        public WaypointsData WaypointsData;
        public string Status;
        public AirportIdentificationTypeData AirportData;
        public RouteInformationData RouteInformationData;
        public ExtraElementData Any;
    }
}
