/*
 * Wraps one generated RWAServiceClient behind IRunwayAnalysisGarneRixService. Each operation
 * passes its request to the client unchanged and returns the client's reply, with no retry or
 * translation. The wrapper owns the client it is given, so disposing the wrapper closes or aborts
 * that client.
 */
using System;
using System.ServiceModel;
using GarneRixWebService.Interfaces;
using GarneRixWebService.RunwayAnalysisGarneRixServiceReference;

namespace GarneRixWebService.Services
{
    public class RunwayAnalysisGarneRixService : IRunwayAnalysisGarneRixService, IDisposable
    {
        /// <summary>
        /// Set once by the constructor and may be null. Dispose handles null, but every other
        /// member dereferences it and would throw NullReferenceException.
        /// </summary>
        private readonly RWAServiceClient m_Client;

        public RunwayAnalysisGarneRixService(RWAServiceClient client)
        {
            m_Client = client;
        }

        /// <summary>
        /// A faulted channel cannot be closed gracefully, so it is aborted. Otherwise Close is
        /// tried, and a communication or timeout error there is handled by Abort, so Dispose does
        /// not pass those errors on.
        /// </summary>
        public void Dispose()
        {
            if (m_Client?.State == CommunicationState.Faulted)
            {
                m_Client.Abort();
            }
            else if (m_Client != null)
            {
                try
                {
                    m_Client.Close();
                }
                catch (CommunicationException)
                {
                    m_Client.Abort();
                }
                catch (TimeoutException)
                {
                    m_Client.Abort();
                }
            }

            ((IDisposable)m_Client)?.Dispose();
        }

        public string RunwayAnalysisGarneRixServiceEndpoint
        {
            // Reads the endpoint the client was built with, which is the URL from the
            // specification the factory used.
            get { return m_Client.Endpoint.Address.ToString(); }
        }

        /// <summary>
        /// Exposes the client's underlying channel. The channel belongs to m_Client and is closed
        /// or aborted when this wrapper is disposed.
        /// </summary>
        public IClientChannel RunwayAnalysisGarneRixServiceInnerChannel 
        {  
            get
            {
                return m_Client.InnerChannel;
            }
        }

        /// <summary>
        /// Each operation here is a synchronous remote call through the client. Exceptions from the
        /// service or the transport reach the caller unchanged.
        /// </summary>
        public bool AddLogMessages(LogRequest request)
        {
            return m_Client.AddLogMessages(request);
        }

        public RWAResponse GetLandingRunwayAnalysis(LandingRWARequest request)
        {
            return m_Client.GetLandingRunwayAnalysis(request);
        }

        public RWAResponse GetRunwayAnalysis(RWARequest request)
        {
            return m_Client.GetRunwayAnalysis(request);
        }

        public RWAResponse GetRunwayAnalysisReport(ReportRWARequest request)
        {
            return m_Client.GetRunwayAnalysisReport(request);
        }

        public StatusResponse GetRunwayAnalysisStatus(StatusRequest request)
        {
            return m_Client.GetRunwayAnalysisStatus(request);
        }

        public RWACalculationResult GetRunwayAnalysisTLR(ReportRWARequest request)
        {
            return m_Client.GetRunwayAnalysisTLR(request);
        }

        public RWAResponse GetTakeOffRunwayAnalysis(TakeOffRWARequest request)
        {
            return m_Client.GetTakeOffRunwayAnalysis(request);
        }

        public AdvancedInitResponse GetValuesInitilzeGarneRixUI(StatusRequest request)
        {
            return m_Client.GetValuesInitilzeGarneRixUI(request);
        }

        public AdvancedResultResponse SetCalculationResult(AdvancedResultRequest request)
        {
            return m_Client.SetCalculationResult(request);
        }

    }
}
