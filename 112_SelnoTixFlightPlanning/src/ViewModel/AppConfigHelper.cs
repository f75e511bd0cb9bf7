/*
 * Reads the previewVersion app setting and reports true only when it equals "true", ignoring case
 * under the current culture; a missing or empty setting counts as false.
 */
using System;
using System.Configuration;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public static class AppConfigHelper
    {
        public static bool IsPreviewVersion()
        {
            string value = ConfigurationManager.AppSettings["previewVersion"];
            // For example, "TRUE" gives true, while "yes" or "1" gives false.
            bool preview = !string.IsNullOrEmpty(value) && value.Equals("true", StringComparison.CurrentCultureIgnoreCase);

            if (preview)
                return true;

            return false;
        }

    }
}
