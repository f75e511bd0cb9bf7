/*
 * Placeholder departure row that shows NO SID as its identifier.
 */
namespace SelnoTix.FlightPlanning.ViewModel.SIDSTAR
{
    public class NoSIDDisplayItem : SIDDisplayItem
    {
        public override string ProcedureIdentifier => "NO SID";
    }
}
