/*
 * Runs one en-route terrain analysis. It turns the caller's option strings into
 * CalculationParameters, has EnrouteTerrainAnalysisRequestFactory build the request from the
 * flight log and airports, and hands the request and the user to the adapter. Any exception along
 * that path is logged and turned into a result with its Error text set, so callers receive a
 * result object rather than an exception.
 */
using SelnoTix.EnrouteTerrainAnalysis.Service;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.ASEnrouteTerrainAnalysis.Adapter.GarneRix;
using SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASEnrouteTerrainAnalysis
{
    public class EnrouteTerrainAnalysisManager
    {
        /// <summary>
        /// The logger is static, so one logger is shared by all instances.
        /// </summary>
        private static readonly ASLog _log = ASLogManager.Instance.GetLogger(typeof(EnrouteTerrainAnalysisManager));
        private IEnrouteTerrainAnalysisService _enrouteTerrainAnalysisAdapter;


        public EnrouteTerrainAnalysisManager()
        {
            // The adapter is fixed here, and no constructor accepts a different
            // IEnrouteTerrainAnalysisService.
            _enrouteTerrainAnalysisAdapter = new GarneRixEnrouteTerrainAnalysisAdapter();
        }

        public EnrouteTerrainAnalysisResult CalculateEnrouteTerrainAnalysis(IUser user, EDTOFlightLog dtoFlightlog, IEnumerable<EDTOAirport> suitableAirports, string depressMandatory, string driftdownMethod, string calculationType, int maxAltDistDepress, int maxAltDistEngineInop)
        {
            string error = string.Empty;
            try
            {
                var calculationParameters = SetCalculationParameters(depressMandatory, driftdownMethod, calculationType, maxAltDistDepress, maxAltDistEngineInop);

                EnrouteTerrainAnalysisRequest request = EnrouteTerrainAnalysisRequestFactory.CreateEnrouteTerrainAnalysisRequest(dtoFlightlog, suitableAirports, calculationParameters);

                return _enrouteTerrainAnalysisAdapter.CalculateEnrouteTerrainAnalysis(request, user);
            }
            catch (Exception ex)
            {
                // The returned text only points to the log. The exception message, including the
                // factory's "No driftdown airports selected", is written to the log alone.
                error = "CalculateEnrouteTerrainAnalysis Exception - See the logfile for further information.";
                _log.CriticalError($"CalculateEnrouteTerrainAnalysis Exception: '{ex.Message}', StackTrace='{ex.StackTrace}'");
            }

            // This is reached only after an exception. Setting Error to non-empty text also
            // switches State to Error.
            return new EnrouteTerrainAnalysisResult
            {
                Error = $"Unable to perform EnrouteTerrain Analysis.\n{error}."
            };
        }

        /// <summary>
        /// Unrecognised strings become NoValue rather than failing, while a null string throws from
        /// ToLower and ends in the catch above. The two distances are stored without checks.
        /// </summary>
        private CalculationParameters SetCalculationParameters(string depressMandatory, string driftdownMethod, string calculationType, int maxAltDistDepress, int maxAltDistEngineInop)
        {
            var calculationParameters   = new CalculationParameters();
            calculationParameters.IsDepressMandatory  = Converter.ConverToDepressMandatory(depressMandatory);
            calculationParameters.Method              = Converter.ConverToDriftDownMethod(driftdownMethod);
            calculationParameters.Type                = Converter.ConvertToCalculationType(calculationType);
            calculationParameters.MaxAltDistDepress   = maxAltDistDepress;
            calculationParameters.MaxAltDistEngineInop = maxAltDistEngineInop;
            return calculationParameters;
        }
    }
}
