/*
 * Describes a fuel policy specification by its aircraft list, departure and destination airports,
 * tail number, traffic load and weekdays. It has a string identity and equality against other
 * specifications.
 */
using System;
using System.Collections.Generic;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASUnits.ASMass;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFuelPolicySpecification : Identifiable<string>, IEquatable<IEFuelPolicySpecification>
    {
        List<IEAircraft> Aircrafts { get; set; }
        IAirport DepAirport { get; set; }

        IAirport DestAirport { get; set; }

        string TailNumber { get; set; }

        ASMass TrafficLoad { get; set; }

        List<DayOfWeek> WeekDays { get; set; }
    }
}
