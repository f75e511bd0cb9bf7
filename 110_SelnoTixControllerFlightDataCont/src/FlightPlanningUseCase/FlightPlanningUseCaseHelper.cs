/*
 * Maps each flight planning use case to two yes/no answers: whether the callsign is changed, and
 * whether the flight level optimization setting is read. The two mappings agree except for
 * NextLeg, which changes the callsign but skips the optimization setting. None, SlideShow and any
 * unlisted value return false in both.
 */
using SelnoTix.Domain.ASInterfaces.Enums;

namespace SelnoTix.Controller.FlightDataController.FlightPlanningUseCase
{
    public static class FlightPlanningUseCaseHelper
    {
        public static bool ShouldChangeCallsign(EFlightPlanningUseCase mode)
        {
            switch (mode)
            {
                case EFlightPlanningUseCase.None:
                    return false;
                case EFlightPlanningUseCase.RouteResearch:
                case EFlightPlanningUseCase.ContingencyFuel:
                case EFlightPlanningUseCase.NextLeg:
                case EFlightPlanningUseCase.RouteLab:
                case EFlightPlanningUseCase.Simulation:
                case EFlightPlanningUseCase.Antidote:
                    return true;
                case EFlightPlanningUseCase.SlideShow:
                    return false;
                default:
                    // Any value not listed above lands here and gets false, so a use case only
                    // gets true through an explicit case.
                    return false;
            }
        }

        public static bool ShouldGetFlightLevelOptimizationSetting(EFlightPlanningUseCase mode)
        {
            switch (mode)
            {
                case EFlightPlanningUseCase.None:
                    return false;
                case EFlightPlanningUseCase.RouteResearch:
                case EFlightPlanningUseCase.ContingencyFuel:
                case EFlightPlanningUseCase.RouteLab:
                case EFlightPlanningUseCase.Simulation:
                case EFlightPlanningUseCase.Antidote:
                    return true;
                // NextLeg sits with the false cases here, unlike in ShouldChangeCallsign.
                case EFlightPlanningUseCase.NextLeg:
                case EFlightPlanningUseCase.SlideShow:
                    return false;
                default:
                    return false;
            }
        }
    }
}
