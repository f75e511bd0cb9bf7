/*
 * Fetches METAR, TAF and LTA text from a crew-briefing web service and reads the latest grid wind
 * date. Each fetch method checks connectivity once, then tries the service up to ten times with a
 * fresh connection per attempt. It returns null when offline or when every attempt throws. The two
 * older lookup methods only throw.
 */
using System;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Foundation.ASWebServices;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Legacy;
using SelnoTix.Legacy.Connectivity;

namespace SelnoTix.Foundation.WX_NOTAM_Fetcher
{
    public class WX_NOTAM_Fetcher
    {
        /// <summary>
        /// Shared by all static methods; each failed fetch attempt is logged here at debug level.
        /// </summary>
        private static ASLog log = ASLogManager.Instance.GetLogger(typeof(WX_NOTAM_Fetcher));

        /// <summary>
        /// Always throws NotImplementedException, whatever the input.
        /// </summary>
        public static string GetWXForAptICAO(string airportICAOCode)
        {
            throw new NotImplementedException("PPS-4596 - Not used more of AirportWXFetcher...");
        }

        public static string GetNOTAMForAptICAO(string airportICAOCode)
        {
            throw new NotImplementedException("Call to old service - not used more about <LoadNOTAMsForAptICAO>");
        }
        /// <summary>
        /// Reads the date locally from ControlPanelShared, with no connectivity check.
        /// </summary>
        public static System.DateTime GetWindDataAvailability()
        {
            return (ControlPanelShared.GetLatestGridWindDate());
        }

        public static string GetAllMetars()
        {
            string result = null;
            // Checked once before the loop. A null result means offline or ten failed attempts,
            // and callers cannot tell which.
            if (!Network.IsConnected)
            {
                return null;
            }
            // Up to ten attempts with no wait between them. For example, if two attempts throw and
            // the third succeeds, two debug entries are logged and the third result is returned.
            for (int i = 0; i < 10; i++)
            {
                try
                {
                    // A new service per attempt, disposed by the using block even when the call
                    // throws.
                    using (IPPSToCrewBriefingService service = WebServiceFactoryFacade.GetPPSToCrewBriefingService())
                    {
                        result = service.GetAllMetarsExcludeInvalidChars();
                    }
                }
                catch (Exception ex)
                {
                    log.Debug(string.Format("An exception occurred when trying to retrieve Metars\r\n{0}", ex.ToString()));
                    continue;
                }
                // Reached only when the call returned without throwing; even a null string ends
                // the retries.
                break;
            }

            return result;
        }

        public static string GetAllTafs()
        {
            string result = null;
            if (!Network.IsConnected)
            {
                return null;
            }
            // Same retry pattern as GetAllMetars, applied to TAFs.
            for (int i = 0; i < 10; i++)
            {
                try
                {
                    using (IPPSToCrewBriefingService service = WebServiceFactoryFacade.GetPPSToCrewBriefingService())
                    {
                        result = service.GetAllTafs();
                    }
                }
                catch (Exception ex)
                {
                    log.Debug(string.Format("An exception occurred when trying to retrieve Tafs\r\n{0}", ex.ToString()));
                    continue;
                }
                break;
            }

            return result;
        }

        public static string GetAllLtas()
        {
            string result = null;
            if (!Network.IsConnected)
            {
                return null;
            }
            // Same retry pattern again, applied to LTAs.
            for (int i = 0; i < 10; i++)
            {
                try
                {
                    using (IPPSToCrewBriefingService service = WebServiceFactoryFacade.GetPPSToCrewBriefingService())
                    {
                        result = service.GetAllLtas();
                    }
                }
                catch (Exception ex)
                {
                    log.Debug(string.Format("An exception occurred when trying to retrieve Ltas\r\n{0}", ex.ToString()));
                    continue;
                }
                break;
            }

            // Stays null if all ten attempts threw.
            return result;
        }
    }
}
