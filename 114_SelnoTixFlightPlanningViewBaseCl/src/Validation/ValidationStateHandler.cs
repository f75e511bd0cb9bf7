/*
 * Callback signature that receives a single ValidationState value.
 */
namespace SelnoTix.FlightPlanningViewBaseClasses.Validation
{
    public delegate void ValidationStateHandler(ValidationState state);
}
