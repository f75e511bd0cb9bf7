/*
 * Carries everything one analysis needs: the converted flight, the caller's parameters, a
 * decompression profile and the escape airports, all filled by
 * EnrouteTerrainAnalysisRequestFactory.
 */
using System.Collections.Generic;
using SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities;


namespace SelnoTix.Domain.ASEnrouteTerrainAnalysis
{
	public class EnrouteTerrainAnalysisRequest
    {
        public Flight              Flight                { get; set; }
        public CalculationParameters OverrideParameters  { get; set; }
        public DecompressionProfile DecompressionProfile { get; set; }
        public IList<EscapeAndDriftdownAirport> EscapeAirports { get; set; }
	}
}
