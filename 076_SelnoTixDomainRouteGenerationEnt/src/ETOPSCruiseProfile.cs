/*
 * Discrete cruise profile that adds a flag for whether oxygen calculations are performed.
 */
using System;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class ETOPSCruiseProfile : DiscreteCruiseProfile
    {
        public Boolean PerformOxygenCalculations { get; set; }
    }
}
