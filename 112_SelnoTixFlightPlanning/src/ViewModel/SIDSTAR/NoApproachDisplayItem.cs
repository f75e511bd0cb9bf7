/*
 * Placeholder approach row labelled NO APPROACH that reports category A and gets its own style.
 */
using SelnoTix.NavigationDatabase.Interfaces;
namespace SelnoTix.FlightPlanning.ViewModel.SIDSTAR
{
    public class NoApproachDisplayItem : ApproachDisplayItem
    {
        public override string ProcedureIdentifier => "NO APPROACH";

        public override ApproachCategory ApproachCategory => ApproachCategory.A;
    }
}
