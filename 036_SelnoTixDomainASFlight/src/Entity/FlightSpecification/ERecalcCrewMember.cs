/*
 * Holds a crew member's name and type, set by the constructor and changeable afterwards through
 * public setters.
 */
using System;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.ASFlight.Entity.FlightSpecification
{
    public class ERecalcCrewMember : IERecalcCrewMember
    {
        public ERecalcCrewMember(string iName, string iType) 
        {
            Name = iName;
            Type = iType;
        }
        public string Name { get; set; }
        public string Type { get; set; }
    }
}
