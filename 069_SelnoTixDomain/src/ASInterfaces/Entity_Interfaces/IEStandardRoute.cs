/*
 * Entity contract for a standard route: an ATC route string from From_Pkt to To_Pkt, valid between
 * a minimum and a maximum flight level and keyed by an int Id.
 */
using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.Pressure;

namespace SelnoTix.Domain.ASInterfaces.Entity_Interfaces
{
    public interface IEStandardRoute : IEntity, Identifiable<int>, IEquatable<IEStandardRoute>
    {
        int Id { get; set; }
        string From_Pkt { get; set; }
        string To_Pkt { get; set; }
        ASFlightLevel Min_Flightlevel { get; set; }
        ASFlightLevel Max_Flightlevel { get; set; }
        string ATCRoute { get; set; }
    }
}
