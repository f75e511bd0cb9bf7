/*
 * Core airport record: ICAO and IATA codes, name, reference position, elevation, magnetic
 * variation, runways, frequencies, FIR, type, IFR and port-of-entry flags. Optional extended data
 * sits in ExtendedAcukwikAirportData.
 */
using System.Collections.Generic;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public partial class Airport : EntityBase
    {
        public IEnumerable<AirportFrequency> AirportFrequencies { get; set; }

        public Length Elevation { get; set; }

        public AcukwikAirportData ExtendedAcukwikAirportData { get; set; }

        public FIR FIR { get; set; }

        public string IATACode { get; set; }

        public string ICAOCode { get; set; }

        public bool IsAirportOfEntry { get; set; }

        /// <summary>
        /// LengthOfLongestRunway is stored separately and is not derived from Runways here, so the
        /// two can disagree if only one is updated.
        /// </summary>
        public Length LengthOfLongestRunway { get; set; }

        public double MagneticVariation { get; set; }

        public string Name { get; set; }

        public SphericPoint ReferencePosition { get; set; }

        public IEnumerable<Runway> Runways { get; set; }

        public bool SupportsIFR { get; set; }

        public AirportType Type { get; set; }
    }
}
