/*
 * Plain data holder for one ETOPS circle: its type, a distance as an ASLength, a flight time, and
 * two display flags.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utility.ASUnits.Length;
using System;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification
{
    public class EETOPSCircle : IEETOPSCircle
    {
        public TypeOfETOPSCircle TypeOfCircle { get; set; }
        public ASLength FlightDistance { get; set; }
        public TimeSpan FlightTime { get; set; }
        public bool ShowOnCB { get; set; }
        public bool ShowOnMap { get; set; }
    }
}
