/*
 * Refreshes the crew members held in a flight specification's aircraft structure with records from
 * the user's crew repository. FillData picks the repository from the aircraft: the shared
 * corporate location, or a location built from the aircraft's custom data set folder. It then
 * hands each crew slot to UpdateCrewMember, which looks the member up by ID and copies the stored
 * record in through Update.
 */
namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
    using ASConfiguration;
    using global::ASInterfaces.UserInterfaces;
    using Aircraft;
    using SelnoTix.Domain.ASFlight.FlightSpecification;
    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
    using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
    using Crew;
    using Crew.Entity;
    using SelnoTix.Domain.ASLocation;


    public class CrewDataFiller : FlightDataFillerBase
    {
        /// <summary>
        /// User whose application instance supplies the crew manager and whose current account
        /// selects the repository location.
        /// </summary>
        private IUser m_User;

        /// <summary>
        /// Initializes a new instace of the <see cref="CrewDataFiller"/>
        /// </summary>
        public CrewDataFiller(IUser user)
        {
            m_User = user;
            FunctionType = FillerFunctionTypes.Pre;

        }

        public override void FillData(IEFlightSpecification iFlightSpec, IFlightLog flightLog)
        {
            // Only the concrete EFlightSpecification exposes the Aircraft needed here, so any
            // other implementation, or one without an aircraft, is left untouched.
            EFlightSpecification flightSpec = iFlightSpec as EFlightSpecification;

            if (flightSpec != null && flightSpec.Aircraft != null)
            {
                EAircraft aircraft = (EAircraft)flightSpec.Aircraft;

                IMCrewRepository repository;

                if (!aircraft.HasCustomDataSet)
                {
                    repository = (IMCrewRepository)EApplication.UserInstance(m_User).CrewManager.GetRepository(new MSharedCorporateLocation(m_User.CurrentAccount));
                }
                else
                {
                    repository = (IMCrewRepository)EApplication.UserInstance(m_User).CrewManager.GetRepository(MDefaultCrewLocation.CreateAircraftSpecificLocation(aircraft.CustomDataSetFolder, m_User.CurrentAccount));
                }

                if (flightSpec.AircraftState != null)
                {
                    EStructure structure = flightSpec.AircraftState.Structure as EStructure;

                    if (structure != null)
                    {
                        foreach (IECrew crew in structure.CrewCompartmentList.GetAllCrew())
                        {
                            UpdateCrewMember(repository, crew);
                        }
                    }
                }
            }
        }

        private void UpdateCrewMember(IMCrewRepository repository, IECrew crew)
        {
            // IDs that are empty or "0" are not looked up, and a lookup that returns null leaves
            // the slot's current data as it is.
            if (!(string.IsNullOrEmpty(crew.CrewMember.CrewMemberID) || crew.CrewMember.CrewMemberID == "0"))
            {
                ECrewMember member = (ECrewMember)repository.GetCrewMember(crew.CrewMember.CrewMemberID);
                if (member != null)
                {
                    crew.CrewMember.Update(member);
                }
            }
        }
    }
}
