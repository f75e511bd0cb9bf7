/*
 * Exposes a read-only flight progress mode, a settable flight time and a method that returns the
 * initial fuel mass.
 */
using SelnoTix.Utility.ASUnits.ASMass;
using System;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFuelState
    {
        FlightProgressMode FlightMode { get; }

        TimeSpan FlightTime { get; set; }

        ASMass GetInitialFuelMass();
    }
}
