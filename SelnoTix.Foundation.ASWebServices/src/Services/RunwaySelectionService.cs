/*
 * Gets runways through the runway selection client for take-off or landing. The four public
 * methods differ only in the usage they set and in whether they ask for the single selected runway
 * or for the list of runways. Each builds its request through CreateRequest, which maps a null
 * user or account to null names rather than throwing.
 */
using System;
using System.Collections.Generic;
using ASInterfaces.UserInterfaces;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.RunwaySelectionServiceReference;

namespace SelnoTix.Foundation.ASWebServices.Services
{
    /// <summary>
    /// Asks the runway selection service for the runway to use, with the user's account and name,
    /// the aircraft, the airport, the time and the use.
    /// </summary>
    public class RunwaySelectionService : WebServiceClientOwner<RunwaySelectionClient>, IRunwaySelectionService, IRunwayRetrievalService
    {
        public RunwaySelectionService(RunwaySelectionClient client) : base(client)
        {
        }

        public IRunwayInformation GetSelectedRunwayForTakeOff(IUser user, string aircraftType, string tailNumber, string airportIcao, DateTime time, Guid gufi)
        {
            return Client.GetSelectedRunway(CreateRequest(user, aircraftType, tailNumber, airportIcao, time, gufi, RunwayUsage.TakeOff));
        }

        public IRunwayInformation GetSelectedRunwayForLanding(IUser user, string aircraftType, string tailNumber, string airportIcao, DateTime time, Guid gufi)
        {
            return Client.GetSelectedRunway(CreateRequest(user, aircraftType, tailNumber, airportIcao, time, gufi, RunwayUsage.Landing));
        }

        /// <summary>
        /// Takes no time, so the request carries DateTime.UtcNow at the moment of the call. The
        /// selection methods instead send the caller's time as given, with no conversion.
        /// </summary>
        public IEnumerable<IRunwayInformation> RetrieveRunwaysForTakeOff(IUser user, string aircraftType, string tailNumber, string airportIcao, Guid gufi)
        {
            return Client.RetrieveRunways(CreateRequest(user, aircraftType, tailNumber, airportIcao, DateTime.UtcNow, gufi, RunwayUsage.TakeOff));
        }

        public IEnumerable<IRunwayInformation> RetrieveRunwaysForLanding(IUser user, string aircraftType, string tailNumber, string airportIcao, Guid gufi)
        {
            return Client.RetrieveRunways(CreateRequest(user, aircraftType, tailNumber, airportIcao, DateTime.UtcNow, gufi, RunwayUsage.Landing));
        }

        /// <summary>
        /// Usage is the only field chosen here; aircraft, tail, airport, time and Guid are copied
        /// unchanged, and the customer name and user name come from the user.
        /// </summary>
        private static RunwaySelectionRequest CreateRequest(IUser user, string aircraftType, string tailNumber, string airportIcao, DateTime time, Guid gufi, RunwayUsage usage)
        {
            return new RunwaySelectionRequest
            {
                CustomerName = user?.CurrentAccount?.Name,
                UserName = user?.UserNameString,
                AircraftType = aircraftType,
                TailNumber = tailNumber,
                AirportIcao = airportIcao,
                Time = time,
                Gufi = gufi,
                Usage = usage
            };
        }
    }
}
