/*
 * Placeholder arrival row that shows NO STAR as its identifier.
 */
namespace SelnoTix.FlightPlanning.ViewModel.SIDSTAR
{
    public class NoSTARDisplayItem : STARDisplayItem
    {
        public override string ProcedureIdentifier => "NO STAR";
    }
}
