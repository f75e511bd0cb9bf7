namespace SelnoTix.Domain.ASRoute
{
    /// <summary>
    /// The role of a route in a flight (EFlightRoute.SpecificRuteType, DraftRoute). No file of this
    /// part names a value; the values come in with the parts that set them (036, 110, 112, 137).
    /// </summary>
    public enum SpecificRouteType
    {
    }
}
