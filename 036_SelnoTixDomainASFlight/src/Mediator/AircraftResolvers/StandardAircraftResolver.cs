/*
 * Resolves the aircraft for a flight file by looking up the file's aircraft id in the injected
 * aircraft repository.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.Manager_interfaces;
using ASInterfaces.UserInterfaces;
using System;
using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;

namespace SelnoTix.Domain.ASFlight.Mediator.AircraftResolvers
{
    public class StandardAircraftResolver : IAircraftResolver
    {
        private IMAircraftRepository m_aircraftRepository;

        public StandardAircraftResolver(IMAircraftRepository aircraftRepository)
        {
            m_aircraftRepository = aircraftRepository;
        }

        /// <summary>
        /// Virtual, so subclasses can override it. When the file's aircraft id is null or empty,
        /// this throws InvalidOperationException and never returns null.
        /// </summary>
        public virtual IEAircraft ResolveAircraft(FLTFile FLT, IAccount account)
        {
            if (!String.IsNullOrEmpty(FLT.AircraftId))
                return m_aircraftRepository.GetAircraft(FLT.AircraftId);

            throw new InvalidOperationException();
        }
    }
}
