/*
 * Declares lookup, update and delete of extra distances attached to airport procedures, keyed by
 * airport, procedure identifier, runway and point identifier; reads come at three widths: one key
 * combination, one airport, or everything.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using SelnoTix.Domain.ASFlight.Entity.AdditionalProcedureDistance;
using SelnoTix.Domain.ASInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.AirportProcedure;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Domain.DataReloadStrategies;
using ASConfiguration;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using ASInterfaces.UserInterfaces;

namespace SelnoTix.Domain.ASFlight.Mediator.Adapters.AdditionalProcedureDistance
{
    /// <summary>
    /// Source of the additional procedure distances that the manager reads (implemented by MAdditionalProcedureDistanceXMLAdapter).
    /// </summary>
    public interface IMAdditionalProcedureDistanceAdapter
    {
        /// <summary>
        /// Takes the stored item itself rather than its keys, so a caller needs an item in hand,
        /// such as one returned by the Get methods.
        /// </summary>
        void DeleteAdditionalDistance(IAdditionalProcedureDistance item);
        /// <summary>
        /// The runway is given as an IRunway here; the next overload takes the runway identifier as
        /// a string, for callers that hold no runway object.
        /// </summary>
        IEnumerable<IAdditionalProcedureDistance> GetAdditionalProcedureDistances(IAirport airport, string procedureIdentifier, IRunway runway, string pointIdentifier);
        IEnumerable<IAdditionalProcedureDistance> GetAdditionalProcedureDistances(IAirport airport, string procedureIdentifier, string runwayIdentifier, string pointIdentifier);
        IEnumerable<IAdditionalProcedureDistance> GetAdditionalProcedureDistancesForAirport(IAirport airport);
        IEnumerable<IAdditionalProcedureDistance> GetAllAdditionalProcedureDistances();
        /// <summary>
        /// No return value reports whether a matching entry already existed, so callers learn the
        /// outcome only by reading again.
        /// </summary>
        void UpdateAdditionalDistance(IAirport airport, string procedureIdentifier, IRunway runway, string pointIdentifier, double distance);
    }
}
