/*
 * SID row subtype that SIDDisplayItemStyle shows with its missed-approach style.
 */
namespace SelnoTix.FlightPlanning.ViewModel.SIDSTAR
{
    public class MissedApproachDisplayItem : SIDDisplayItem
    {
    }
}
