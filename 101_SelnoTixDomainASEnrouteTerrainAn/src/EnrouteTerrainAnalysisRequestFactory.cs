/*
 * Builds an EnrouteTerrainAnalysisRequest from the service-layer flight log, the chosen airports
 * and the parsed parameters. The airport check runs first, so an empty selection fails before the
 * flight log is converted. Conversion then goes through Converter, and each airport is wrapped as
 * a preferred escape airport for both uses. The decompression profile is the same fixed one for
 * every request.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities;
using SelnoTix.Domain.ServiceInterfaces.Entity;

namespace SelnoTix.Domain.ASEnrouteTerrainAnalysis
{
	public class EnrouteTerrainAnalysisRequestFactory
    {
        public static EnrouteTerrainAnalysisRequest CreateEnrouteTerrainAnalysisRequest(EDTOFlightLog dtoFlightlog, IEnumerable<EDTOAirport> suitableAirports, CalculationParameters calculationParameters)
        {
            // Null and empty are treated alike. When called from EnrouteTerrainAnalysisManager,
            // the thrown Exception is caught and logged there.
            if (suitableAirports == null || !suitableAirports.Any())
            {
                throw new Exception("Calculation could not be performed. No driftdown airports selected");
            }
            return new EnrouteTerrainAnalysisRequest
            {
                Flight = Converter.Convert(dtoFlightlog),
                OverrideParameters = calculationParameters,
                EscapeAirports = CreateEscapeAirportList(suitableAirports),
                        DecompressionProfile =  CreateDecompressionProfile()
                        };
        }

        /// <summary>
        /// Keeps duplicates and follows the input order. A null Position gives a reference point of
        /// 0, 0, 0 rather than an exception, while the airport's own Elevation is copied as given,
        /// and TimeException stays unset.
        /// </summary>
        private static IList<EscapeAndDriftdownAirport> CreateEscapeAirportList(IEnumerable<EDTOAirport> suitableAirports)
        {
            var airports = new List<EscapeAndDriftdownAirport>();

            foreach (var airport in suitableAirports)
            {
                var escapeAndDriftdownAirport = new EscapeAndDriftdownAirport
                {
                    ICAOCode           = airport.Identifier,
                    Elevation          = airport.Elevation,
                    ReferencePosition  = new SphericPoint
                    {
                        Elevation = airport.Position != null ? airport.Position.Elevation : 0,
                        Latitude = airport.Position != null ? airport.Position.Latitude : 0,
                        Longitude = airport.Position != null ? airport.Position.Longitude : 0
                    },
                    Applicability      = Applicability.Both,
                    Preferred          = true
                };
                airports.Add(escapeAndDriftdownAirport);
            }

            // The result is returned as an array, so the IList has a fixed size and Add or Remove
            // on EscapeAirports throws NotSupportedException.
            return airports.ToArray();
        }
        /// <summary>
        /// Ignores the flight and the parameters: every request gets 12 total minutes and one step
        /// of 12 minutes at altitude 10000.
        /// </summary>
        private static DecompressionProfile CreateDecompressionProfile()
        {
            return new DecompressionProfile
            {
                PaxOxygenSystemTotalMinutes = 12,
                Steps = new List<Step>() { new Step() { StepTimeInMinutes = 12, Altitude = 10000 } }
            };
        }
    }

}
