/*
 * Asks whether the user should be warned before closing.
 */
namespace SelnoTix.FlightPlanningViewBaseClasses.Interface
{
    public interface IShouldWarnUserBeforeClosing
    {
        bool ShouldWarnUserBeforeClosing();
    }
}
