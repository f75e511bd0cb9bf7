/*
 * Translates between the domain and the web service at the request and response boundary. It uses
 * the Converter to build the service request, then copies the service response's reports, message,
 * error and optional maximum take-off weight into a domain result.
 */
using ETARefEntities = SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities;
using SelnoTix.Foundation.ASWebServices;
using System.Linq;
using WS = SelnoTix.Foundation.ASWebServices.EnrouteTerrainAnalysisServiceReference;

namespace SelnoTix.Domain.ASEnrouteTerrainAnalysis.Adapter.GarneRix
{
    public class GarneRixEnrouteTerrainAnalysisRequestResponseFactory
    {
        public static WS.CalculateEnrouteTerrainAnalysisRequest CreateGarneRixEnrouteTerrainAnalysisRequest(EnrouteTerrainAnalysisRequest request)
        {
            return new WS.CalculateEnrouteTerrainAnalysisRequest
            {
                DecompressionProfile = Converter.Convert(request.DecompressionProfile),
                OverrideParameters = Converter.Convert(request.OverrideParameters),
                EscapeAirports = Converter.Convert(request.EscapeAirports).ToArray(),
                FlightInformation = Converter.Convert(request.Flight)
            };
        }

        public static EnrouteTerrainAnalysisResult CreateGarneRixEnrouteTerrainAnalysisResult(WS.TerrainAnalysisResponse response)
        {
            var result = new EnrouteTerrainAnalysisResult();
            // Concatenates the pilot report and the planning report with no separator. A null part
            // counts as empty, so "A" plus null gives "A".
            result.Report = response.PilotReport + response.PlanningReport;

            // The service's message is stored under the service-message type, separate from the
            // result's own message types.
            result.SetMessage(EnrouteTerrainAnalysisResultMessageTypes.EnrouteTerrainAnalysisServiceMessage, response.Message);
            result.Error = response.Error;
            // The guard is needed because converting a weight reads its Value and Unit directly,
            // so a missing weight leaves the result's MaxTakeOffWeight unset.
            if (response.MaxTakeOffWeight != null)
            {
                result.MaxTakeOffWeight = Converter.Convert(response.MaxTakeOffWeight);
            }

            return result;
        }
    }
}
