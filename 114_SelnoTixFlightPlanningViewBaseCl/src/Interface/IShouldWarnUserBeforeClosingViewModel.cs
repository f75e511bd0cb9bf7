/*
 * The same closing-warning question, asked of a view model.
 */
namespace SelnoTix.FlightPlanningViewBaseClasses.Interface
{
    public interface IShouldWarnUserBeforeClosingViewModel
    {
        bool ShouldWarnUserBeforeClosing();
    }
}
