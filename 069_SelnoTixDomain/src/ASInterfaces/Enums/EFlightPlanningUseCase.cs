using System.Linq;

namespace SelnoTix.Domain.ASInterfaces.Enums
{
    public enum EFlightPlanningUseCase
    {
        /// <summary>
        /// Opening mode of flight planning. The trailing notes give the expected read-only and
        /// mainlog state for each mode.
        /// </summary>
        NotSet = 0,
        CreateEmpty = 1 , //read-only = false, mainlog = false 
        CreateFromDraft = 2 , //read-only = depends whether this is a draft or a longlived mainlog (from filed or from agenda)
        CreateNextLeg = 3 , //read-only = false, mainlog = true
        OpenPreviouslyFiled = 4 , //read-only = true, mainlog = false
        CopyFromPreviouslyFiled = 5 , //read-only = false, mainlog = false
        CreateFromScheduled = 6 , //read-only = false, mainlog = false
        CreateReclearanceInFlight = 7 , //read-only = false, mainlog = false
        OpenAsManualATCSheet = 8, //read-only = false, mainlog = false
        Antidote,
        ContingencyFuel,
        RouteLab,
        RouteResearch,
        Simulation,
        SlideShow,
        None = NotSet,
        NextLeg = CreateNextLeg,
        DraftFlight = CreateFromDraft,
        // Names the flight list uses.
        CloneFlight = CopyFromPreviouslyFiled,
        OpenExistingCrewBriefingFlight = OpenPreviouslyFiled,
        OpenExistingScheduledFlight = CreateFromScheduled,
        ReclearanceInFlight = CreateReclearanceInFlight,
        // FlightPlanning's names: a new flight planning module's flight, a next leg flight
        FLIGHT_PLANNING = CreateEmpty,
        LegFlight = CreateNextLeg,
    }
}
