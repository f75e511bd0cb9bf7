/*
 * Holds constants that this partial class shares across files: a reference latitude and longitude
 * used to rank candidate navigation items for track points, and a map from one-letter track keys
 * to airport identifiers.
 */
using SelnoTix.Legacy.NavItems;
using SelnoTix.Legacy.Navigation;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASErrorHandling;
using System.Collections.Generic;

namespace SelnoTix.NavigationDataManager
{
    public partial class NavigationDataHelper
    {
        #region Class fields

        private const double AusotsLonRef = 125.0;
        private const double AusotsLatRef = -20.0;

        /// <summary>
        /// The AUSOTS processing compares keys to a track id's first or second character and values
        /// to the departure or destination airport id.
        /// </summary>
        private static readonly Dictionary<string, string> s_AustralianAirportCodes =
            new Dictionary<string, string>() {
                    {"A", "YSSY"},
                    {"B", "YMML"},
                    {"C", "YBBN"},
                    { "K", "YPPH"}
            };
        #endregion
    }
}
