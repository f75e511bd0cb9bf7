namespace SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference
{
    /// <summary>
    /// An error that the flight-plan validation service (NM) reports for a route. 047's
    /// ERouteValidationState keeps a list of them; no caller reads a member yet.
    /// </summary>
    public interface IFPSError
    {
    }

    /// <summary>
    /// An input error that the flight-plan validation service reports for a request (ERouteValidationState.NMInputErrors).
    /// </summary>
    public class InputValidationError
    {
    }
}
