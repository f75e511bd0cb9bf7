/*
 * Asks the user's en-route alternate manager to recalculate the flight specification's en-route
 * alternates, passing along the handler the caller supplied. Its constructor sets FunctionType to
 * Manual. The engine's batch passes select only None, Pre and Post fillers, while
 * FlightDataCompletionEngine.GetAndFillData runs a filler of any type after setting
 * SpecialDataHandler on it.
 */
namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification.DataFilling
{
    using System.Collections.Generic;
    using System.Linq;
    using ASConfiguration;
    using global::ASInterfaces.ManagerInterfaces;
    using global::ASInterfaces.UserInterfaces;
    using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
    using SelnoTix.NavigationDatabase.Interfaces;

    /// <summary>
    /// Responsible for managing enroute alternates proposals
    /// </summary>
    public class EnrouteAlternateDataFiller : FlightDataFillerBase
    {
        /// <summary>
        /// User whose application instance provides the en-route alternate manager.
        /// </summary>
        private IUser m_User;

        /// <summary>
        /// Initializes a new instace of the <see cref="EnrouteAlternateDataFiller"/>
        /// </summary>
        public EnrouteAlternateDataFiller(IUser user)
        {
            m_User = user;
            FunctionType = FillerFunctionTypes.Manual;
        }

        public override void FillData(IEFlightSpecification iFlightSpec, IFlightLog flightLog)
        {
            // Without a handler nothing is recalculated; GetAndFillData sets SpecialDataHandler to
            // null when called without one.
            if (SpecialDataHandler != null)
            {
                // A handler that is not an IEERAHandler becomes null through the as cast and is
                // passed on as null.
                IEERAHandler handler = SpecialDataHandler as IEERAHandler;
                EApplication.UserInstance(m_User).EnRouteAlternateManager.Recalculate(iFlightSpec, handler);
            }
        }

        private IEnumerable<IAirport> GetUserDefinedAirports(IEFlightSpecification iFlightSpec)
        {
            List<IAirport> airports = new List<IAirport>();
            IEnumerable<IEEnRouteAlternateProposal> proposals = GetEnRouteAlternates(iFlightSpec);

            if (proposals.Any())
            {
                foreach (IEEnRouteAlternateProposal proposal in proposals)
                {
                    if (proposal.AlternateAirports != null)
                    {
                        foreach (IAirport airport in proposal.AlternateAirports)
                        {
                            airports.Add(airport);
                        }
                    }
                }
            }
            else
            {
                IEnumerable<IEStandardAlternateProposal> standards = GetStandardAlternates(iFlightSpec);

                if (standards.Any())
                {
                    foreach (IEStandardAlternateProposal proposal in standards)
                    {
                        if (proposal.AlternateAirports != null)
                        {
                            foreach (IAirport airport in proposal.AlternateAirports)
                            {
                                airports.Add(airport);
                            }
                        }
                    }
                }
            }

            return airports;
        }

        private IEnumerable<IEEnRouteAlternateProposal> GetEnRouteAlternates(IEFlightSpecification iFlightSpec)
        {
            return EApplication.UserInstance(m_User).EnRouteAlternateManager.GetEnRouteAlternateAirports(iFlightSpec);
        }

        private IEnumerable<IEStandardAlternateProposal> GetStandardAlternates(IEFlightSpecification iFlightSpec)
        {
            return EApplication.UserInstance(m_User).StandardAlternateManager.GetStandardAlternateAirports(iFlightSpec);
        }
    }
}
