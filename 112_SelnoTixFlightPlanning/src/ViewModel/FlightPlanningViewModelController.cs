/*
 * Declares a controller class whose only member is a parameterless constructor with an empty body.
 */
namespace SelnoTix.FlightPlanning.ViewModel
{
	public class FlightPlanningViewModelController
	{
		public FlightPlanningViewModelController()
		{

		}
	}
}
