/*
 * Runs one enroute terrain analysis through the remote service and always hands back a result
 * object instead of throwing. The request factory builds the service request, and a service client
 * for the given user is resolved through the Unity container of web service factories. The call's
 * response is turned back into a domain result by the same factory. Each failure is caught by
 * type, logged as a critical error and folded into a result whose Error text explains the failure.
 */
using SelnoTix.EnrouteTerrainAnalysis.Service;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using System;
using System.ServiceModel;
using Unity;
using WebServiceFactory = SelnoTix.Foundation.ASWebServices.WebServiceFactory;

using ETARefEntities = SelnoTix.Domain.ASEnrouteTerrainAnalysis.Entities;
using WS = SelnoTix.Foundation.ASWebServices.EnrouteTerrainAnalysisServiceReference;

namespace SelnoTix.Domain.ASEnrouteTerrainAnalysis.Adapter.GarneRix
{
    public class GarneRixEnrouteTerrainAnalysisAdapter : IEnrouteTerrainAnalysisService
    {
        /// <summary>
        /// CalculateEnrouteTerrainAnalysis is the single function needed by the external regards to the ETA
        /// </summary>
        public EnrouteTerrainAnalysisResult CalculateEnrouteTerrainAnalysis(EnrouteTerrainAnalysisRequest enrouteTerrainAnalysisRequest, global::ASInterfaces.UserInterfaces.IUser user)
        {
            // Set by whichever catch block runs and read only when the error result is built after
            // the try.
            string exceptionMessage = string.Empty;
            try
            {
                WS.CalculateEnrouteTerrainAnalysisRequest etaRequest = GarneRixEnrouteTerrainAnalysisRequestResponseFactory.CreateGarneRixEnrouteTerrainAnalysisRequest(enrouteTerrainAnalysisRequest);

                // The service factory is resolved from the shared container on every call, not
                // cached in the adapter.
                IEnrouteTerrainAnalysisServiceFactory enrouteTerrainAnalysisServiceFactory = WebServiceFactory.WebServiceFactoryContainer.WebServiceFactories.Resolve<IEnrouteTerrainAnalysisServiceFactory>();
                
                // The client is obtained per user, so the user decides which service connection is
                // used.
                WS.TerrainAnalysisResponse resultFromGarneRix =  enrouteTerrainAnalysisServiceFactory.GetEnrouteTerrainAnalysisService(user).CalculateEnrouteTerrainAnalysis(etaRequest);
                
                EnrouteTerrainAnalysisResult result = GarneRixEnrouteTerrainAnalysisRequestResponseFactory.CreateGarneRixEnrouteTerrainAnalysisResult(resultFromGarneRix);

                // A result in the Error state is logged but still returned normally, not turned
                // into an exception.
                if (result.State.Equals(EnrouteTerrainAnalysisResultStateTypes.Error))
                {
                    log.CriticalError(string.Format("Unable to perform EnrouteTerrain Analysis.\n{0}.", result.Error));
                }

                return result;
            }
            catch (FaultException<WS.ValidationFault> faultEx)
            {
                // The two typed fault catches must stay ahead of the plain FaultException catch
                // because they derive from it. Their text comes from the fault's Detail rather
                // than from the exception message.
                exceptionMessage = string.Format("FaultException<ValidationFault> - {0}", faultEx.Detail.Message);
                log.CriticalError(string.Format("CalculateEnrouteTerrainAnalysis ValidationException: '{0}",faultEx.Detail.Message));
            }
            catch (FaultException<WS.GarneRixFault> faultEx)
            {
                exceptionMessage = string.Format("FaultException<GarneRixFault> - {0}", faultEx.Detail.Message); 
                log.CriticalError(string.Format("CalculateEnrouteTerrainAnalysis GarneRixException: '{0}", faultEx.Detail.Message));

            }
            catch (FaultException faultEx)
            {
                // FaultException derives from CommunicationException, so this catch must stay
                // above the CommunicationException catch or it would never be reached.
                exceptionMessage = string.Format("FaultException - {0}", faultEx.Message);
                log.CriticalError(string.Format("CalculateEnrouteTerrainAnalysis GarneRixException: '{0}", faultEx.Message));

            }
            catch (CommunicationException comEx)
            {
                exceptionMessage = string.Format("CommunicationException - {0}", comEx.Message);
                log.CriticalError(string.Format("CalculateEnrouteTerrainAnalysis Exception: '{0}", comEx.Message));
            }
            catch (TimeoutException timeEx)
            {
                exceptionMessage = string.Format("TimeoutException - {0}", timeEx.Message);
                log.CriticalError(string.Format("CalculateEnrouteTerrainAnalysis Exception: '{0}", timeEx.Message));

            }
            catch (System.Exception ex)
            {
                // The caller gets only a generic message here. The exception text and stack trace
                // go only to the log.
                exceptionMessage = "Exception - See the logfile for further information.";
                log.CriticalError(string.Format("CalculateEnrouteTerrainAnalysis Exception: '{0}', StackTrace='{1}'", ex.Message, ex.StackTrace));
            }
            // Every caught failure ends here with the same "Unable to perform" prefix that the
            // Error-state log line uses, followed by the type-tagged message.
            return new EnrouteTerrainAnalysisResult{Error = string.Format("Unable to perform EnrouteTerrain Analysis.\n{0}.", exceptionMessage)};
        }

        /// <summary>
        /// One logger is shared by all instances of the adapter.
        /// </summary>
        private static readonly ASLog log = ASLogManager.Instance.GetLogger(typeof(GarneRixEnrouteTerrainAnalysisAdapter));
    }
}
