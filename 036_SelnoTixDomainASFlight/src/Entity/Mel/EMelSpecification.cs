/*
 * Collects the MEL-derived limits for one flight. Each limit is wrapped in an object holding the
 * value with its remark and MEL item number, in integer, string, bool or route form, next to
 * nullable adjustment flags, the list of applicable limitations and a GUID.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASFlight.Entity.Mel
{
    public class EMelSpecification : IEMelSpecification
    {      
        public IEMelInteger MaxFlightLevel { get; set; }
        /// <summary>
        /// The four route flight levels use the route form, which adds a Valid flag to value,
        /// remark and item number.
        /// </summary>
        public IEMelRoute MaxDestRouteFlightLevel { get; set; }
        public IEMelRoute MaxAlt1RouteFlightLevel { get; set; }
        public IEMelRoute MaxAlt2RouteFlightLevel { get; set; }
        public IEMelRoute MaxDAltRouteFlightLevel { get; set; }
        public Nullable<bool> MaxFlightLevelAdjusted { get; set; }
        public IEMelInteger MaxTakeOffMass { get; set; }
        public IEMelInteger MaxLandingMass { get; set; }
        public IEMelInteger PaxLimit { get; set; }
        public Nullable<bool> PaxLimitAdjusted { get; set; }
        public IEMelString Airport { get; set; }
       
        public IEMelString AtcEquipment10a { get; set; }
      
        public IEMelString AtcEquipment10b { get; set; }
        
        public IEMelBool AllowedToFlyRvsm { get; set; }
        
        public IEMelBool AllowedToFlyMnps { get; set; }        
        public IEMelBool EtopsAllowed { get; set; }
        public IEMelInteger EtopsMinutes { get; set; }
        public IEMelInteger AddFuelDeviation { get; set; }
        public IEMelInteger SpeedDeviation { get; set; }
        public IEMelBool AntiIceAllowed { get; set; }

        public IEnumerable<IEMelLimitation> MelLimitations { get; set; }

        /// <summary>
        /// Guid is a value type, so this reads Guid.Empty until assigned.
        /// </summary>
        public Guid LastWarningMessageGuid { get; set; }
    }
}
