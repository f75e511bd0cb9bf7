/*
 * Mutable container for SID, STAR and approach route data: identifiers, point lists, distances,
 * runways and source strings for the departure and arrival procedures, with no logic of its own.
 */
using System.Collections.Generic;
using VB.SelnoTix.LegacyFoundation.ASFLTFileFoundation;

namespace SelnoTix.Domain.ASFlight.FlightCalculation
{
    public class FLTSIDSTARRouteData
    {
        /// <summary>
        /// Starts all three point lists empty so callers can add points directly; the setters still
        /// allow replacing them, including with null.
        /// </summary>
        public FLTSIDSTARRouteData()
        {
            STARPoints = new List<FLTPoint>();
            SIDPoints = new List<FLTPoint>();
            ApproachPoints = new List<FLTPoint>();
        }

        public string ATCRoute { get; set; }

        public string SIDIdentifier { get; set; }

        public string DeparturePointIdentifier { get; set; }

        public string DepartureInfo { get; set; }

        public List<FLTPoint> SIDPoints { get; set; }

        public double SIDDistance { get; set; }

        public string STARIdentifier { get; set; }

        public string ArrivalPointIdentifier { get; set; }

        public string ArrivalInfo { get; set; }

        public List<FLTPoint> STARPoints { get; set; }

        public double STARDistance { get; set; }

        public FLTFile.DepType DepartureProcedureType { get; set; }

        public string ApproachIdentifier { get; set; }

        public string ApproachPathIdentifier { get; set; }

        public List<FLTPoint> ApproachPoints { get; set; }

        public double ApproachDistance { get; set; }

        public string DestinationRunway { get; set; }

        public string DepartureRunway { get; set; }

        public string SidSource { get; set; }

        public string StarSource { get; set; }

    }
}
