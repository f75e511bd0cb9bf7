/*
 * Entity contract for a flight level limit that applies to an Annex and to departure and
 * destination lists, with a description that can also be read as
 * DescriptionWithoutChangeStatement.
 */
using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.Pressure;

namespace SelnoTix.Domain.ASInterfaces.Entity_Interfaces
{
    public interface IRADFLLimit : IEntity, Identifiable<int>, IEquatable<IRADFLLimit>
    {
        int Id { get; set; }
        string Annex { get; set; }
        string DepList { get; set; }
        string DestList { get; set; }
        ASFlightLevel Flightlevel { get; set; }
        string Description { get; set; }
        string DescriptionWithoutChangeStatement { get; }
    }
}
