/*
 * Plain settable data carriers for a flight calculation request. FlightSpecification holds the
 * aircraft, airports, ICAO ident, flight level, scheduled departure and ATC route, and links to
 * FlightCalculationOptions, whose one member holds the SID/STAR settings. No member validates or
 * sets defaults, so CalculationOptions and SIDSTAROptions stay null until assigned.
 */
using System;
using SelnoTix.Foundation.ASWebServices.Interfaces;

namespace SelnoTix.Domain.BorderIntersection.Entity
{
    public class FlightSpecification : IFlightSpecification
    {
        public string AircraftTailNumber { get; set; }

        public string TypeOfAircraft { get; set; }

        public string DepartureAirport { get; set; }

        public string DestinationAirport { get; set; }

        public string ICAOIdent { get; set; }

        /// <summary>
        /// Nullable, so an unset flight level is kept apart from level zero.
        /// </summary>
        public int? FlightLevel { get; set; }

        public DateTime ScheduledTimeOfDeparture { get; set; }

        public string ATCRoute { get; set; }

        public IFlightCalculationOptions CalculationOptions { get; set; }
    }

    public class FlightCalculationOptions : IFlightCalculationOptions
    {
        public IFlightCalculationSIDSTAROptions SIDSTAROptions { get; set; }
    }


    public class FlightCalculationSIDSTAROptions : IFlightCalculationSIDSTAROptions
    {
        public bool ForceUseOfProceduresIfAvailable { get; set; }
        public bool FullSIDSTARCalculation { get; set; }
        public bool IgnoreExplicitSIDSTARsInATCString { get; set; }
        public int SIDDistance { get; set; }
        public int STARDistance { get; set; }
        public bool UseLongestSIDSTAR { get; set; }
        public bool UseShortestSIDSTAR { get; set; }
        public bool UseStaticSIDSTARDistance { get; set; }
    }
}
