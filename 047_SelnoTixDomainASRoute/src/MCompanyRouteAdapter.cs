/*
 * Keeps a fixed-width route file in a folder and exposes it as two parallel cached lists,
 * clsStoredRoute and ClsRouteListItem, built from the same lines in the same order. Reads go
 * through LoadingAllRoutes, which re-parses the file only when its SHA-256 hash differs from the
 * one kept from the last parse. A file-change reload strategy empties both caches and that hash,
 * so the next read starts over. Writes either append one row (CreateRoute), rebuild the whole file
 * (UpdateRoute, SaveAllRoutes, and DeleteRoute after a rotating backup), or merge default routes
 * into it (SaveAsDefaultRoutes). Rows that go through the fixed-width writer take their layout
 * from an embedded XML resource. Validation error texts live only in memory in ValidateInfoList,
 * keyed by route unique id, and are copied onto the items on every parse.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.DataReload;
using SelnoTix.Domain.ASRoute.Entity;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Foundation.PelroVo;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.StoredRoutesFoundation;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASIoUtility;
using SelnoTix.Utility.ASIoUtility.FileLockHelper;
using ASInterfaces.UserInterfaces;
using SelnoTix.Domain.Airport;

namespace SelnoTix.Domain.ASRoute
{
    public class MCompanyRouteAdapter : IMRouteFoundationAdapter, IMUserDataAdapter
    {
        /// <summary>
        /// Regular expression character class that a one-character route variant must match in
        /// IsRouteVariantValid.
        /// </summary>
        private const string m_RouteVariantPattern = "[0-9,A-Z]";
        /// <summary>
        /// Number of rotating backup copies kept by CreateCompanyRouteBackup; the backup extension
        /// is ".00" plus this digit, so it stays three characters only while the value is at most
        /// 9.
        /// </summary>
        private const int MAX_BACKUPFILES = 9;
        /// <summary>
        /// A non-blank line shorter than this is recorded in m_RouteFoundationErrors, but it is
        /// still parsed and kept if its constructors accept it.
        /// </summary>
        private const int MAXLINELENGTH = 998;
        private static readonly ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(MCompanyRouteAdapter));
        private readonly string m_FileName = "PPSRoute.pps";
        private readonly string m_Path;
        private readonly IUser m_User;
        private readonly AirportManager airportManagerInstance;
        /// <summary>
        /// SHA-256 hex hash of the file at the last successful parse; an empty value means the next
        /// load re-reads the file whatever its content.
        /// </summary>
        private string checksum = "";
        /// <summary>
        /// List-item view of the file; filled together with m_CompanyRoutes so index n in both
        /// refers to the same line.
        /// </summary>
        private IEnumerable<ClsRouteListItem> m_CompanyRoutes1;
        /// <summary>
        /// Stored-route view of the same lines; returned by LoadAllRoutes, while LoadingAllRoutes
        /// returns m_CompanyRoutes1.
        /// </summary>
        private IEnumerable<clsStoredRoute> m_CompanyRoutes;
        private string m_CompanyRouteFileName;
        private List<string> m_RouteFoundationErrors;
        /// <summary>
        /// Validation error texts per route unique id; kept only in memory and reapplied to freshly
        /// parsed items, so they survive reloads of the file.
        /// </summary>
        private Dictionary<string, CompanyRouteValidateInfo> ValidateInfoList = new Dictionary<string, CompanyRouteValidateInfo>();

        public MCompanyRouteAdapter(string path, IUser user)
        {
            m_Path = path;
            m_User = user;
            m_RouteFoundationErrors = new List<string>();
            // The airport manager is fetched once for the current UTC time and used by
            // BuildRouteName to look up IATA codes.
            airportManagerInstance = AirportManager.GetInstance(DateTime.UtcNow, user);
            // The route file is always the fixed name m_FileName inside the given folder.
            m_CompanyRouteFileName = Path.Combine(m_Path, m_FileName);
            var adaptFileName = new ASFileName(CompanyRouteFileName);
            // The reload strategy watches the route file; its DataChanged handler empties the
            // caches and the checksum, then raises this adapter's own DataChanged.
            ReloadStrategy = new MFileChangedDataReloadStrategy(adaptFileName);
            ReloadStrategy.DataChanged += ReloadStrategy_DataChanged;
        }

        public event EventHandler DataChanged;
        /// <summary>
        /// Raises the <see cref="DataChanged"/> event.
        /// </summary>
        /// <param name="e"></param>
        protected virtual void OnDataChanged(EventArgs e)
        {
            if (DataChanged != null)
            {
                DataChanged(this, e);
            }
        }
        /// <summary>
        /// Runs when the reload strategy reports a change to the route file. Both caches are
        /// emptied rather than set to null and the checksum is cleared, so the next load, forced
        /// or not, re-reads the file.
        /// </summary>
        private void ReloadStrategy_DataChanged(object sender, EventArgs e)
        {
            /* Mark the actual data as dirty. */
            if (m_CompanyRoutes != null)
            {
                m_CompanyRoutes = Enumerable.Empty<clsStoredRoute>();
            }
            if (m_CompanyRoutes1 != null)
            {
                m_CompanyRoutes1 = Enumerable.Empty<ClsRouteListItem>();
            }
            checksum = string.Empty;
            OnDataChanged(new EventArgs());
        }
        /// <summary>
        /// Gets or sets the reload strategy.
        /// </summary>
        /// <value>The reload strategy.</value>
        /// <failsafe>*True*, since this property will return always a valid result, <see cref="IMDataReloadStrategy"/>. May throw an exception it self, see there.</failsafe>
        public IMDataReloadStrategy ReloadStrategy { get; set; }

        #region SelnoTix.Domain.ASRoute.IMCompanyRouteAdapter Member

        /// <summary>
        /// The time argument is not used; the result comes from the stored-route cache after
        /// LoadingAllRoutes has refreshed both caches.
        /// </summary>
        public IEnumerable<clsStoredRoute> LoadAllRoutes(bool forceLoad, DateTime time)
        {
            // With an empty stored-route cache the checksum is cleared, so LoadingAllRoutes
            // re-parses even when the file has not changed since the last parse.
            if(m_CompanyRoutes == null || !m_CompanyRoutes.Any())
            {
                checksum = string.Empty;
            }
            // The returned list-item collection is ignored here; the call fills m_CompanyRoutes as
            // a side effect.
            LoadingAllRoutes(forceLoad);
            if (m_CompanyRoutes != null)
            {
                s_Log.Debug("LoadAllRoutes - Number of routes returned: " + m_CompanyRoutes.Count().ToString());
            }
            return m_CompanyRoutes;
        }
        /// <summary>
        /// Entries accumulate over successive parses of the file, so a line with an error is listed
        /// again on each re-parse, until Clean clears the list.
        /// </summary>
        public IEnumerable<string> RouteFoundationErrors
        {
            get
            {
                return m_RouteFoundationErrors;
            }
        }

        public string CompanyRouteFileName
        {
            get
            {
                return m_CompanyRouteFileName;
            }
        }

        /// <summary>
        /// Forces a load, which hashes the file and re-parses it only if the hash changed, then
        /// compares the trimmed id exactly.
        /// </summary>
        public bool DoesRouteExist(string routeUniqueId)
        {
            routeUniqueId = TrimString(routeUniqueId);
            return LoadingAllRoutes(true)
                .Any(i => i.RouteUniqueId.Equals(routeUniqueId));
        }
        /// <summary>
        /// True when another route (different unique id) has the same departure and destination
        /// codes and the same type and variant; a type or variant counts as equal when both sides
        /// are null or empty. The two airport codes are compared untrimmed.
        /// </summary>
        public bool DoesOtherRouteExist(string depICAOCode, string destICAOCode, string routeType, string routeVariant, string notEquelsRouteUniqueId)
        {
            routeType = TrimString(routeType);
            routeVariant = TrimString(routeVariant);
            notEquelsRouteUniqueId = TrimString(notEquelsRouteUniqueId);
            return LoadingAllRoutes(true)
                .Any(i => {
                    if (!String.IsNullOrEmpty(depICAOCode) && i.Adep.Equals(depICAOCode) && !i.RouteUniqueId.Equals(notEquelsRouteUniqueId) &&
                        !String.IsNullOrEmpty(destICAOCode) && i.Dest.Equals(destICAOCode))
                        if (((String.IsNullOrEmpty(i.RouteType) && String.IsNullOrEmpty(routeType)) || i.RouteType.Equals(routeType)))
                            if (((String.IsNullOrEmpty(i.RouteVariant) && String.IsNullOrEmpty(routeVariant)) || i.RouteVariant.Equals(routeVariant)))
                            {
                                return true;
                            }
                    return false;                    
                }
            ); 
        }
        /// <summary>
        /// Uses the cached list without a forced reload, so it reads the file only when the cache
        /// is empty.
        /// </summary>
        public bool DoesCityPairRouteExist(string depICAOCode, string destICAOCode)
        {
            return LoadingAllRoutes(false)
                .Any(i => 
                    !String.IsNullOrEmpty(depICAOCode) && i.Adep.Equals(depICAOCode) &&
                    !String.IsNullOrEmpty(destICAOCode) && i.Dest.Equals(destICAOCode)                    
                );
        }

        /// <summary>
        /// An empty string is valid (no variant), null is not, and otherwise exactly one character
        /// matching m_RouteVariantPattern is required.
        /// </summary>
        public bool IsRouteVariantValid(string routeVariant)
        {
            bool valid = false;
            if ((routeVariant != null && routeVariant.Length == 0) ||
                (!string.IsNullOrEmpty(routeVariant) && routeVariant.Length == 1 && Regex.IsMatch(routeVariant, m_RouteVariantPattern)))
            {
                valid = true;
            }
            return valid;
        }
        /// <summary>
        /// Digit variants are kept as their number and letter variants as the negated character
        /// code, so "A" becomes -65. Example with keys enumerated as 1, 2, 4: key starts at 1, the
        /// candidates above it are 2 and 4, the maximum plus one is 5, and the loop finds the gap
        /// at 3 and returns "3". With variants "9" and "A" the next number is 10, which is out of
        /// range, so the letter search starts at -65, finds it used, moves to -66 and returns "B".
        /// </summary>
        public string GetNextRouteVariant(string depICAOCode, string destICAOCode)
        {
            var routeVariantList = new Dictionary<int, int>();
            if (!String.IsNullOrEmpty(depICAOCode) && !String.IsNullOrEmpty(destICAOCode))
            {
                DateTime time = DateTime.Now;
                var allRoutes = LoadAllRoutes(true, time)
                    .Where(r => r.Adep == depICAOCode && r.Dest == destICAOCode)
                    .OrderBy(r => r.RouteVariant);

                foreach (var route in allRoutes)
                {
                    if (!String.IsNullOrEmpty(route.RouteVariant) && IsRouteVariantValid(route.RouteVariant))
                    {
                        int variantNumber;
                        if (!Int32.TryParse(route.RouteVariant, out variantNumber))
                        {
                            // A variant that is not a number is a single letter here, because
                            // IsRouteVariantValid allowed it, so its character code is stored
                            // negated.
                            variantNumber = 0 - Convert.ToInt32(route.RouteVariant.ToCharArray()[0]);
                        }
                        // Duplicate variants on the same city pair collapse to one key.
                        if (!routeVariantList.ContainsKey(variantNumber))
                        {
                            routeVariantList.Add(variantNumber, variantNumber);
                        }
                    }
                }
            }
            // No route for this pair, or an empty code, gives the first variant "1".
            if (routeVariantList.Count == 0)
            {
                return "1";
            }
            var key = routeVariantList.Keys.First();
            var negativeList = routeVariantList.Keys.Where(k => k > key).ToList();
            int nextRouteVariant = routeVariantList.Keys.Max() + 1;
            // When only letter variants exist, the maximum plus one is still negative and there is
            // no candidate above the first key, so numbering starts again at "1".
            if (nextRouteVariant == 0 || (nextRouteVariant < 0 && negativeList.Count == 0))
            {
                return "1";
            }
            // Walks upward from the first key and takes the first unused number just above a used
            // one.
            foreach (var item in negativeList)
            {
                if (key + 1 < item)
                {
                    nextRouteVariant = key + 1;
                    break;
                }
                key = item;
            }
            // Past 9, or when the candidate is still negative, the numeric range is left and the
            // lowest unused letter from A to Z is taken instead.
            if (nextRouteVariant > 9 || nextRouteVariant < 0)
            {
                List<int> negativeArray = routeVariantList.Keys.Where(k => k < 0).ToList();
                nextRouteVariant = -65;    //Variant is chr(65) = A
                // Steps down from -65 to -90, that is A to Z; if every letter is used the value
                // ends at -91 and the range check below throws.
                while (negativeArray.Contains(nextRouteVariant))
                {
                    nextRouteVariant--;
                    if (nextRouteVariant < -90)    //Variant is chr(90) = Z
                    {
                        break;
                    }
                }
                if (nextRouteVariant > -65 || nextRouteVariant < -90)
                {
                    throw new Exception("Route variant must be a number (0-9) or a letter (A-Z)");
                }
                else
                {
                    // Negating the key gives back the character code, so -66 is returned as "B".
                    return ((char)(0 - nextRouteVariant)).ToString();
                }
            }
            else
            {
                return nextRouteVariant.ToString();
            }
        }
        /// <summary>
        /// Returns null when the id is not found; otherwise the file is loaded twice, once by
        /// DoesRouteExist and once here, both forced.
        /// </summary>
        public clsStoredRoute GetClsStoredRoute(string routeUniqueId)
        {
            clsStoredRoute route = null;
            if (DoesRouteExist(routeUniqueId))
            {
                DateTime time = DateTime.Now;
                route = LoadAllRoutes(true, time)
                    .First(i => i.RouteUniqueId.Equals(routeUniqueId));
            }
            return route;
        }

        /// <summary>
        /// Returns null when the id is not found; the existence check and the lookup each force a
        /// load.
        /// </summary>
        public ClsRouteListItem GetClsRouteListItem(string routeUniqueId)
        {
            ClsRouteListItem route = null;
            if (DoesRouteExist(routeUniqueId))
            {
                route = LoadingAllRoutes(true)
                    .First(i => i.RouteUniqueId.Equals(routeUniqueId));
            }
            return route;
        }

        /// <summary>
        /// The default of false uses the cached lists unless the stored-route cache is empty.
        /// </summary>
        public IEnumerable<clsStoredRoute> GetAllClsStoredRoute(bool forceLoad = false)
        {
            DateTime time = DateTime.Now;
            return LoadAllRoutes(forceLoad, time);
        }
        public IEnumerable<ClsRouteListItem> GetAllClsRouteListItem(bool forceLoad = false)
        {
            return LoadingAllRoutes(forceLoad);
        }

        /// <summary>
        /// Creates the route.
        /// </summary>
        /// <param name="route">The route.</param>
        /// <param name="routeType">Type of the route.</param>
        /// <param name="routeVariant">The route variant.</param>
        /// <param name="remarks">The remarks.</param>
        /// <returns></returns>
        public string CreateRoute(EFlightRoute route, string routeType, string routeVariant, string remarks, string SIDIdent, string STARIdent)
        {
            // Stays null only if an exception leaves the method, because every normal path either
            // sets it or throws.
            string generatedUniqueId = null;
            routeType = TrimString(routeType);
            routeVariant = TrimString(routeVariant);
            var uniqueId = Guid.NewGuid().ToString();
            // A freshly generated GUID is checked against the ids already in the file before it is
            // used as the new route's unique id.
            if (route != null && !DoesRouteExist(uniqueId))
            {
                /* Open the input stream */
                var inputStream = Assembly.GetAssembly(typeof(MCompanyRouteAdapter)).GetManifestResourceStream("SelnoTix.Domain.ASRoute.Mediator.Adapters.CompanyRouteFormat.xml");

                // The stream is opened in Append mode when the file exists, so the new row is
                // added after all current lines; CreateNew is used only for a missing file.
                FileStream fs = null;
                try
                {
                    if (File.Exists(CompanyRouteFileName))
                    {
                        fs = new FileStream(CompanyRouteFileName, FileMode.Append);
                    }
                    else
                    {
                        fs = new FileStream(CompanyRouteFileName, FileMode.CreateNew);
                    }

                    /* Fill the current route into list */
                    var ADEPCode = route.DepartureAirport.Airport.Identifier;
                    var DESTCode = route.DestinationAirport.Airport.Identifier;

                    // CreateDataTable reads the layout stream, so it is rewound before
                    // WriteFixedWidth has to read the same layout again.
                    var outputTable = ASFixedWidthWriter.CreateDataTable(inputStream);
                    inputStream.Seek(0, SeekOrigin.Begin);
                    DataRow row = outputTable.NewRow();
                    row["ADEPPoint"] = ADEPCode.ToString();
                    row["DESTPoint"] = DESTCode.ToString();
                    row["ATCRoute"] = route.ATCRouteWithoutSIDSTAR;
                    row["FlightLevel"] = route.FlightLevel;
                    // Distance and validity are left blank for a new route; the blank Valid field
                    // means the route has not been checked.
                    row["RouteDistance"] = "";
                    row["Valid"] = " ";

                    /* Create a route name if is not specified */
                    if (String.IsNullOrEmpty(route.RouteName))
                    {
                        // Without a name the route gets "DEP-DEST" from BuildRouteName, with IATA
                        // codes when the user setting asks for them.
                        route.RouteName = BuildRouteName(ADEPCode, DESTCode);
                    }
                    // Padding to ten characters makes Substring(0, 10) safe for short names and
                    // cuts longer ones.
                    route.RouteName = route.RouteName.PadRight(10);

                    if (String.IsNullOrEmpty(routeType)) routeType = " ";
                    if (String.IsNullOrEmpty(routeVariant)) routeVariant = " ";
                    // The stored name is exactly twelve characters: ten for the name, one for the
                    // type and one for the variant. Example: name "AAAA-BBBB", type "C", variant
                    // "1" gives "AAAA-BBBB C1"; empty type and variant become spaces.
                    row["PPSRouteName"] = String.Format("{0}{1}{2}", route.RouteName.Substring(0, 10), routeType.Substring(0, 1), routeVariant.Substring(0, 1));
                    row["Remarks"] = remarks ?? String.Empty;
                    row["UniqueId"] = uniqueId;
                    row["SIDIdent"] = SIDIdent;
                    row["STARIdent"] = STARIdent;
                    outputTable.Rows.Add(row);
                    ASFixedWidthWriter.WriteFixedWidth(inputStream, outputTable, fs);
                    // A new route starts with an empty validation error entry under its unique id.
                    UpdateValidateInfoList(uniqueId, null, null, string.Empty);
                    generatedUniqueId = uniqueId;
                }
                finally
                {
                    if (inputStream != null)
                    {
                        inputStream.Dispose();
                    }
                    if (fs != null)
                    {
                        fs.Dispose();
                    }
                }
            }
            else
            {
                // Reached when the route is null or when the generated GUID already exists in the
                // file.
                if (route == null)
                {
                    throw new Exception("CreateRoute - Route is null!");
                }
                throw new Exception("CreateRoute - Route exist!");
            }
            return generatedUniqueId;
        }
        /// <summary>
        /// Same append path as the other overload, but it takes codes, route, remarks and
        /// validation state from a list item and writes no SID or STAR identifiers.
        /// </summary>
        public string CreateRoute(ClsRouteListItem route)
        {
            string generatedUniqueId = null;
            var uniqueId = Guid.NewGuid().ToString();
            if (route != null && !DoesRouteExist(uniqueId))
            {
                var inputStream = Assembly.GetAssembly(typeof(MCompanyRouteAdapter)).GetManifestResourceStream("SelnoTix.Domain.ASRoute.Mediator.Adapters.CompanyRouteFormat.xml");
                FileStream fs = null;
                try
                {
                    if (File.Exists(CompanyRouteFileName))
                    {
                        fs = new FileStream(CompanyRouteFileName, FileMode.Append);
                    }
                    else
                    {
                        fs = new FileStream(CompanyRouteFileName, FileMode.CreateNew);
                    }
                    var ADEPCode = route.Adep;
                    var DESTCode = route.Dest;

                    var outputTable = ASFixedWidthWriter.CreateDataTable(inputStream);
                    inputStream.Seek(0, SeekOrigin.Begin);
                    DataRow row = outputTable.NewRow();
                    row["ADEPPoint"] = ADEPCode;
                    row["DESTPoint"] = DESTCode;
                    row["ATCRoute"] = route.Route;
                    row["FlightLevel"] = route.Flightlevel;
                    row["RouteDistance"] = "";
                    row["Valid"] = " ";
                    /* Create a route name if is not specified */
                    if (String.IsNullOrEmpty(route.RouteName))
                    {
                        route.RouteName = BuildRouteName(ADEPCode, DESTCode);
                    }
                    // Same twelve-character name rule as the other overload: ten padded or cut
                    // name characters, then one type and one variant character.
                    route.RouteName = route.RouteName.PadRight(10);
                    var routeType = route.RouteType;
                    if(String.IsNullOrEmpty(routeType)) routeType = " ";
                    var routeVariant = route.RouteVariant;
                    if (String.IsNullOrEmpty(routeVariant)) routeVariant = " ";
                    row["PPSRouteName"] = String.Format("{0}{1}{2}", route.RouteName.Substring(0, 10), routeType.Substring(0, 1), routeVariant.Substring(0, 1));
                    row["Remarks"] = route.Remarks ?? String.Empty;
                    row["UniqueId"] = uniqueId;
                    outputTable.Rows.Add(row);
                    ASFixedWidthWriter.WriteFixedWidth(inputStream, outputTable, fs);
                    // Carries the item's current validation error over to the new unique id.
                    UpdateValidateInfoList(uniqueId, route.Failed, route.OldFailed, route.ValidateError);
                    generatedUniqueId = uniqueId;
                }
                finally
                {
                    if (inputStream != null)
                    {
                        inputStream.Dispose();
                    }
                    if (fs != null)
                    {
                        fs.Dispose();
                    }
                }

            }
            else
            {
                if(route == null)
                {
                    throw new Exception("CreateRoute - Route is null!");                    
                }
                throw new Exception("CreateRoute - Route exist!");
            }
            return generatedUniqueId;
        }
        /// <summary>
        /// Rewrites the whole file from the serialised lines of every cached item, with the
        /// matching item's line replaced by the given route's line.
        /// </summary>
        public void UpdateRoute(ClsRouteListItem route)
        {
            if (route != null && DoesRouteExist(route.RouteUniqueId))
            {
                int i = 0;
                List<string> newLineList = new List<string>();
                route.RouteType = TrimString(route.RouteType);
                route.RouteVariant = TrimString(route.RouteVariant);
                // The validation error is stored before the rewrite, so the next parse copies it
                // onto the reloaded items.
                UpdateValidateInfoList(route.RouteUniqueId, route.Failed, route.OldFailed, route.ValidateError);

                // The forced load makes the rewrite start from the file's current content.
                foreach (ClsRouteListItem clsRouteListItem in LoadingAllRoutes(true))
                {
                    newLineList.Add(clsRouteListItem.GetStoredRouteFileLine());
                    if (clsRouteListItem.RouteUniqueId.Equals(route.RouteUniqueId))
                    {
                        // i follows the position of the line just added, so the replacement lands
                        // on the entry for the matching unique id.
                        newLineList[i] = route.GetStoredRouteFileLine();
                    }
                    i++;
                }
                StringBuilder sb = new StringBuilder();
                foreach (string line in newLineList)
                {
                    sb.AppendLine(line);
                }
                // WriteAllText replaces the file in one call; the changed content then gives a new
                // checksum, so the next forced load re-parses.
                File.WriteAllText(CompanyRouteFileName, sb.ToString());
            }
            else
            {
                if(route == null)
                {
                    throw new Exception("UpdateRoute - Route is null!");
                }
                throw new Exception("UpdateRoute - Route exist not!");
            }
        }
        /// <summary>
		/// Deletes the route.
		/// </summary>
		/// <param name="routeUniqueId">The unique id of the route.</param>
		/// <returns></returns>
		public bool DeleteRoute(string routeUniqueId)
        {
            // A backup is taken first, so the rotation holds the file as it was before the delete.
            if (DoesRouteExist(routeUniqueId))
            {
                CreateCompanyRouteBackup();
                Stream outputStream = Assembly.GetAssembly(typeof(MCompanyRouteAdapter)).GetManifestResourceStream("SelnoTix.Domain.ASRoute.Mediator.Adapters.CompanyRouteFormat.xml");
                if (outputStream == null)
                {
                    throw new Exception("Error deleting route - ConfigStream (CompanyRouteFormat.xml) is missing");
                }
                if (File.Exists(CompanyRouteFileName))
                {
                    DataTable outputTable = ASFixedWidthWriter.CreateDataTable(outputStream);

                    //Select all Route with different UniqueId
                    DateTime time = DateTime.Now;
                    // Routes are reloaded from the file and every one with the deleted id is
                    // removed; the rest are written back in their original order.
                    List<clsStoredRoute> routes = LoadAllRoutes(true, time).ToList();
                    routes.RemoveAll(r => r.RouteUniqueId.Equals(routeUniqueId));

                    foreach (clsStoredRoute route in routes)
                    {
                        string failed = " ";
                        DataRow row = outputTable.NewRow();
                        row["ADEPPoint"] = route.Adep;
                        row["DESTPoint"] = route.Dest;
                        row["ATCRoute"] = route.Route;
                        row["FlightLevel"] = route.FL;
                        row["RouteDistance"] = route.Distance;
                        // The optional fields (alternates, flight level limits, days and validity
                        // dates) are written only for routes whose Failed flag is set; otherwise
                        // Valid stays a blank.
                        if (route.Failed != null)
                        {
                            failed = ((bool)route.Failed) ? "1" : "0";
                            row["ALT1"] = route.Alt1;
                            row["ALT1FlightLevel"] = route.Alt1FL;
                            row["ALT2"] = route.Alt2;
                            row["ALT2FlightLevel"] = route.Alt2FL;
                            row["MinFlightLevel"] = route.MinFL;
                            row["MaxFlightLevel"] = route.MaxFL;
                            row["DayOfWeek"] = route.DOW;
                            row["DayOfListFlight"] = FormatDate(route.DOLF);
                            row["NavValidFrom"] = FormatDate(route.ValidFrom);
                            row["NavValidTo"] = FormatDate(route.ValidTo);
                            row["NavCycle"] = route.ValidForNAVCycle;
                            row["OperationalValidFrom"] = FormatDate(route.OprValidFrom);
                            row["OperationalValidTo"] = FormatDate(route.OprValidTo);
                        }
                        row["Valid"] = failed;
                        if (String.IsNullOrEmpty(route.Name))
                        {
                            // Only routes without a name get one generated from their codes; the
                            // name then follows the same twelve-character rule as CreateRoute.
                            route.Name = GenerateRouteName(route);
                        }
                        route.Name = route.Name.PadRight(10);
                        if (String.IsNullOrEmpty(route.RouteType)) route.RouteType = " ";
                        if (String.IsNullOrEmpty(route.RouteVariant)) route.RouteVariant = " ";
                        row["PPSRouteName"] = String.Format("{0}{1}{2}", route.Name.Substring(0, 10), route.RouteType.Substring(0, 1), route.RouteVariant.Substring(0, 1));

                        row["Remarks"] = route.Remarks ?? String.Empty;
                        row["UniqueId"] = route.RouteUniqueId;
                        // Null is written as a blank, true as "1" and false as "0".
                        row["UseSpecifiedATCRoutingForFiling"] = route.UseSpecifiedATCRoutingForFiling == null ? " " : ((bool)route.UseSpecifiedATCRoutingForFiling ? "1" : "0");
                        row["SIDIdent"] = route.SIDIdent;
                        row["STARIdent"] = route.STARIdent;

                        outputTable.Rows.Add(row);
                    }
                    // The layout stream was consumed by CreateDataTable and is rewound for the
                    // writer.
                    outputStream.Seek(0, SeekOrigin.Begin);
                    // FileMode.Create truncates the file, so only the remaining routes are left in
                    // it.
                    using (FileStream fs = new FileStream(CompanyRouteFileName, FileMode.Create))
                    {
                        ASFixedWidthWriter.WriteFixedWidth(outputStream, outputTable, fs);
                    }
                    var key = routeUniqueId;
                    // The validation entry of the deleted route is dropped from memory as well.
                    if (ValidateInfoList.ContainsKey(key))
                    {
                        ValidateInfoList.Remove(key);
                    }
                    return true;
                }
                // Also returns true when the file has disappeared since the existence check;
                // nothing is written in that case.
                return true;
            }
            else
            {
                throw new Exception("DeleteRoute - Route exist not!");
            }

        }
        #endregion


        /// <summary>
        /// Rewrites the whole file from the given items in their order, updating each item's
        /// validation error in memory first; a null list does nothing.
        /// </summary>
        public void SaveAllRoutes(List<ClsRouteListItem> routeList)
        {
            if (routeList != null)
            {
                StringBuilder sb = new StringBuilder();
                try
                {
                    foreach (ClsRouteListItem clsRouteListItem in routeList)
                    {
                        UpdateValidateInfoList(clsRouteListItem.RouteUniqueId, clsRouteListItem.Failed, clsRouteListItem.OldFailed, clsRouteListItem.ValidateError);
                        sb.AppendLine(clsRouteListItem.GetStoredRouteFileLine());
                    }
                    try
                    {
                        var contents = sb.ToString();
                        IFileLockHelper fileHelper = new FileLockHelper();
                        // The write waits for the file lock through FileLockHelper; a false result
                        // is turned into an IOException.
                        if (!fileHelper.WaitForFileLockAndWrite(CompanyRouteFileName, contents))
                        {
                            throw new IOException("FileLockHelper.WaitForFileLockAndWrite time out for " + CompanyRouteFileName);
                        }
                    }
                    catch
                    {
                        // Any failure in the write, including the timeout, is rethrown as a
                        // general exception naming the file; the outer catch then wraps that
                        // exception's ToString in another exception.
                        throw new Exception(string.Format("An Error occurred while trying to save Company Route File: {0}", CompanyRouteFileName));
                    }
                }
                catch (Exception ex)
                {
                    throw new Exception(ex.ToString());
                }

            }
        }
        /// <summary>
        /// Rotates up to nine copies: the oldest (.009) is deleted, each .00n-1 is copied to .00n
        /// going downward, and finally the current file is copied to .001. Example: for
        /// "PPSRoute.pps" the copies are "PPSRoute.001" to "PPSRoute.009". Every file error is
        /// swallowed, so a failed backup never stops the caller.
        /// </summary>
        public void CreateCompanyRouteBackup()
        {
            String writeExtension = null;
            String readExtension = null;
            String writeFileName = null;
            String readFileName = null;

            try
            {
                String fileName = CompanyRouteFileName;
                if (File.Exists(fileName))
                {
                    // Counting down keeps each older copy from being overwritten before it has
                    // been moved one step up.
                    for (int i = MAX_BACKUPFILES; i >= 1; i--)
                    {
                        writeExtension = ".00" + (i).ToString();
                        readExtension = ".00" + (i - 1).ToString();
                        // The extension is swapped by replacing its text in the full path with the
                        // numbered one.
                        writeFileName = fileName.Replace(Path.GetExtension(fileName), writeExtension);
                        readFileName = fileName.Replace(Path.GetExtension(fileName), readExtension);

                        if (i == MAX_BACKUPFILES)
                        {
                            if (File.Exists(writeFileName))
                            {
                                try
                                {
                                    File.Delete(writeFileName);
                                }
                                catch
                                {
                                    //Do Nothing
                                }
                            }
                        }
                        try
                        {
                            if (File.Exists(readFileName))
                            {
                                File.Copy(readFileName, writeFileName, true);
                            }
                        }
                        catch
                        {
                            //Do Nothing
                        }
                    }
                    try
                    {
                        // After the loop writeFileName holds the .001 name, so the current file
                        // becomes the newest backup.
                        File.Copy(fileName, writeFileName, true);
                    }
                    catch
                    {
                        //Do Nothing
                    }
                }
            }
            catch
            { 
                //Do Nothing
            }
        }
        /// <summary>
        /// Builds "DEP-DEST-TYPE-VARIANT", with empty parts for a missing type or variant. Example:
        /// "AAAA", "BBBB", null, "1" gives "AAAA-BBBB--1". "***" is returned only if formatting
        /// throws.
        /// </summary>
        public string CreateValidateErrorListKey(string depICAOCode, string destICAOCode, string routeType, string routeVariant)
        {
            var key = "***";
            try
            {
                key = string.Format(
                    "{0}-{1}-{2}-{3}",
                    depICAOCode,
                    destICAOCode,
                    string.IsNullOrEmpty(routeType) ? string.Empty : routeType, 
                    string.IsNullOrEmpty(routeVariant) ? string.Empty : routeVariant);
            }
            catch (Exception)
            {
            }
            return key;
        }
        public Dictionary<string, CompanyRouteValidateInfo> GetValidateInfoList
        {
            get
            {
                return ValidateInfoList;
            }
        }
        /// <summary>
        /// An existing entry keeps its object and only its ValidateError is replaced; otherwise a
        /// new entry holding only that error is added. Failed and OldFailed are not stored.
        /// </summary>
        private void UpdateValidateInfoList(string key, bool? Failed, bool? OldFailed, string ValidateError)
        {
            if (ValidateInfoList.ContainsKey(key))
            {
                ValidateInfoList[key].ValidateError = ValidateError;
            }
            else
            {
                var item = new CompanyRouteValidateInfo
                {
                    ValidateError = ValidateError
                };
                ValidateInfoList.Add(key, item);
            }
            
        }
        /// <summary>
        /// Null and empty strings are returned unchanged; anything else is trimmed at both ends.
        /// </summary>
        private String TrimString(String value)
        {
            string trimValue = value;
            if (!String.IsNullOrEmpty(value))
            {
                trimValue = value.Trim();
            }
            return trimValue;
        }
        /// <summary>
        /// Reads the file only when the list cache is empty or forceLoad is set, and then only if
        /// the current hash is empty or differs from the stored checksum. A parse replaces both
        /// caches at once; when the file is missing or locked the caches keep what they held. The
        /// caller's member name is logged only.
        /// </summary>
        private  IEnumerable<ClsRouteListItem> LoadingAllRoutes(bool forceLoad = false, [CallerMemberName] string memberName = "")
        {
            // Null caches are replaced by empty lists, so the rest of the method and every caller
            // can enumerate them.
            if (m_CompanyRoutes == null)
            {
                m_CompanyRoutes = new List<clsStoredRoute>();
            }
            if (m_CompanyRoutes1 == null)
            {
                m_CompanyRoutes1 = new List<ClsRouteListItem>();
            }
            var selnoTixDataHasBeenModified = false;
            s_Log.Debug("Loading All Routes called by: " + memberName);
            s_Log.Debug("Checksum: " + checksum);
            if ((m_CompanyRoutes1 == null || !m_CompanyRoutes1.Any() || forceLoad))
            {
                // A hash that could not be computed comes back empty and forces a re-read attempt
                // below.
                var checkSumBefore = GetChecksum(CompanyRouteFileName);
                s_Log.Debug("(m_CompanyRoutes1 == null || !m_CompanyRoutes1.Any() || forceLoad) => Old checksum: " + checksum + " - new checksum: " + checkSumBefore);
                if (File.Exists(CompanyRouteFileName))
                {
                    if (string.IsNullOrEmpty(checkSumBefore) || checkSumBefore != checksum)
                    {
                        IFileLockHelper fileHelper = new FileLockHelper();
                        // Waits up to 1500 for the read lock to go away; any status above
                        // FileIsNotLocked shows its message in a message box and nothing is
                        // parsed.
                        var fileLockResult = fileHelper.AwaitFileReadUnlocked(CompanyRouteFileName, 1500);
                        if (fileLockResult.FileLockStatus > EFileLockStatus.FileIsNotLocked)
                        {
                            System.Windows.Forms.MessageBox.Show(fileLockResult.Message);
                            /* Error reading from file*/
                        }
                        else if (fileLockResult.FileLockStatus == EFileLockStatus.FileIsNotLocked)
                        {
                            // The checksum is taken after the lock wait, so the stored value
                            // belongs to the content read next rather than to the earlier hash.
                            checksum = GetChecksum(CompanyRouteFileName);
                            var allStoredRoutes = new List<clsStoredRoute>();
                            var allListItemRoutes = new List<ClsRouteListItem>();
                            int index = 0;

                            // The file is opened read-only and other readers may share it; the
                            // large buffer lets the read work through big files in few disk reads.
                            using (var fs = File.Open(CompanyRouteFileName, FileMode.Open, FileAccess.Read, FileShare.Read))
                            using (var bs = new BufferedStream(fs, 1200000))
                            using (var sr = new StreamReader(bs))
                            {
                                string line = sr.ReadLine();
                                while (line != null)
                                {
                                    if (!string.IsNullOrEmpty(line.Trim()))
                                    {
                                        try
                                        {
                                            if (line.Length < MAXLINELENGTH)
                                            {
                                                var error = string.Format("Error in routefile at line {0} - Length: {1}, Expected: {2}", (index + 1).ToString(), line.Length.ToString(), MAXLINELENGTH.ToString());
                                                m_RouteFoundationErrors.Add(error);
                                            }
                                            // The first line whose 37 characters from offset 167
                                            // are blank sets the flag, which later rewrites the
                                            // whole file. While the flag is still false, a line
                                            // shorter than 204 characters makes Substring throw
                                            // and the catch drops that line.
                                            if (!selnoTixDataHasBeenModified)
                                            {
                                                if (String.IsNullOrEmpty(line.Substring(167, 37).Trim()))
                                                {
                                                    selnoTixDataHasBeenModified = true;
                                                }
                                            }
                                            // Both views parse the same line; the list item takes
                                            // its unique id from the stored route, so the two
                                            // always agree.
                                            var newStoredRoute = new clsStoredRoute(line);
                                            var clsListItem = new ClsRouteListItem(line);
                                            clsListItem.Source = CompanyRouteFileName;
                                            clsListItem.Id = index;
                                            clsListItem.RouteUniqueId = newStoredRoute.RouteUniqueId;
                                            var key = clsListItem.RouteUniqueId;
                                            // A validation error held in memory for this id is
                                            // copied onto both freshly parsed objects.
                                            if (ValidateInfoList.Count > 0 && ValidateInfoList.ContainsKey(key))
                                            {
                                                var validateInfo = ValidateInfoList[key];
                                                clsListItem.ValidateError = validateInfo.ValidateError;
                                                newStoredRoute.ValidateError = validateInfo.ValidateError;
                                            }
                                            allListItemRoutes.Add(clsListItem);
                                            allStoredRoutes.Add(newStoredRoute);                                            
                                        }
                                        catch
                                        {
                                            //ignore invalid routes.
                                        }
                                    }
                                    line = sr.ReadLine();
                                    index++;
                                }
                            }
                            // Both caches are replaced together, so an exception during reading
                            // leaves the previous pair untouched.
                            m_CompanyRoutes = allStoredRoutes;
                            m_CompanyRoutes1 = allListItemRoutes;
                        }
                    }
                }
            }
            // When a line had the blank field, the file is rewritten from the parsed items through
            // SaveAllRoutes; this changes the file's hash, so the next forced load re-parses it.
            if (selnoTixDataHasBeenModified)
            {
                SaveAllRoutes(m_CompanyRoutes1.ToList());
            }
            
            if (m_CompanyRoutes1 != null)
            {
                s_Log.Debug("LoadingAllRoutes - Number of routes returned: " + m_CompanyRoutes1.Count().ToString());
            }
            return m_CompanyRoutes1;
        }

        /// <summary>
        /// Returns the SHA-256 hash of the file's bytes as uppercase hex without separators (64
        /// characters), or an empty string when the file cannot be read; the failure is only
        /// logged.
        /// </summary>
        private static string GetChecksum(string file)
        {
            s_Log.Debug("Getting Checksum for file: " + file);
            try
            {
                // The buffer is sized to the file length plus 1000, so the whole file fits into
                // one buffer.
                long fileSizeInLenght = new FileInfo(file).Length;
                using (var stream = new BufferedStream(File.OpenRead(file), (int)fileSizeInLenght + 1000))
                {
                    var sha = new SHA256Managed();
                    var checksum = sha.ComputeHash(stream);
                    return BitConverter.ToString(checksum).Replace("-", String.Empty);
                }
            }
            catch(Exception e)
            {
                s_Log.Debug("Error getting checksum: " + e.ToString());
            }
            return String.Empty;
        }
        /// <summary>
        /// Gets the name of the route.
        /// </summary>
        /// <param name="route">The route.</param>
        /// <returns></returns>
        /// <failsafe>*False*, no route name and no ICAO code for Adept or Dest causes an exception.</failsafe>
        private string GetRouteName(EFlightRoute route)
        {
            string name = String.Empty;
            // A given name is returned as it is; only a missing name is built from the two airport
            // identifiers.
            if (String.IsNullOrEmpty(route.RouteName))
            {
                var ADEPCode = route.DepartureAirport.Airport.Identifier;
                var DESTCode = route.DestinationAirport.Airport.Identifier;
                name = BuildRouteName(ADEPCode, DESTCode);
            }
            else
            {
                name = route.RouteName;
            }
            return name;
        }
        /// <summary>
        /// Returns an empty string when the route already has a name; a name is built only when it
        /// is missing.
        /// </summary>
        private string GenerateRouteName(clsStoredRoute route)
        {
            string name = String.Empty;
            if (String.IsNullOrEmpty(route.Name))
            {
                var ADEPCode = route.Adep;
                var DESTCode = route.Dest;
                name = BuildRouteName(ADEPCode, DESTCode);
            }
            return name;

        }

        /// <summary>
        /// Gives "DEP-DEST"; with UseIATAAirportIdentifiers on, each end is replaced by its IATA
        /// code when the airport is found and has one, independently of the other. Example: only
        /// the departure has an IATA code, giving "AAA-BBBB".
        /// </summary>
        private string BuildRouteName(string ADEPCode, string DESTCode)
        {
            var ADEPAirportIdentifier = ADEPCode;
            var DESTAirportIdentifier = DESTCode;
            // The setting is read for this adapter's user on every call, so a changed setting
            // applies to the next name built.
            var userSettings = global::ASConfiguration.EApplication.GenericInstance.UserInstance(m_User).UserSettings;
            if (userSettings.UseIATAAirportIdentifiers)
            {
                IAirport depAirport = airportManagerInstance.GetAirportByICAO(ADEPCode);
                if (depAirport != null && ((depAirport.IATA != null) && !String.IsNullOrEmpty(depAirport.IATA)))
                {
                    ADEPAirportIdentifier = depAirport.IATA;
                }

                IAirport destAirport = airportManagerInstance.GetAirportByICAO(DESTCode);
                if (destAirport != null && ((destAirport.IATA != null) && !String.IsNullOrEmpty(destAirport.IATA)))
                {
                    DESTAirportIdentifier = destAirport.IATA;
                }
            }
            return String.Format("{0}-{1}", ADEPAirportIdentifier, DESTAirportIdentifier);
        }

        /// <summary>
        /// Parses every line of the route file with ASRoute.Route.LoadRoute and keeps the non-null
        /// results; a missing file gives an empty list.
        /// </summary>
        private List<ASRoute.Route> ReadExistingData()
        {
            var existingList = new List<ASRoute.Route>();
            if (File.Exists(CompanyRouteFileName))
            {
                using (var file = new FileStream(CompanyRouteFileName, FileMode.Open, FileAccess.ReadWrite))
                {
                    using (var streamReader = new StreamReader(file))
                    {
                        string line;
                        while ((line = streamReader.ReadLine()) != null)
                        {
                            var route = ASRoute.Route.LoadRoute(line);
                            if (route != null)
                            {
                                existingList.Add(route);
                            }
                        }
                        streamReader.Close();
                    }
                    file.Close();
                }
            }
            return existingList;
        }
        /// <summary>
        /// Merges the given routes into the file's existing content as default routes (no type, no
        /// variant), replacing any default route of the same city pair, then writes the complete
        /// list back.
        /// </summary>
        public void SaveAsDefaultRoutes(IEnumerable<EFlightRoute> routes)
        {
            List<ASRoute.Route> routeList = ReadExistingData();

            foreach (EFlightRoute item in routes)
            {
                var adep = item.DepartureAirport.Airport.Identifier;
                var dest = item.DestinationAirport.Airport.Identifier;
                // Only an entry with the same departure and destination and with both type and
                // variant empty counts as the default route to replace.
                Func<ASRoute.Route, bool> check = r => r.Dest == dest && r.Adep == adep && String.IsNullOrEmpty(r.RouteVariant) && String.IsNullOrEmpty(r.RouteType);
                var flightLevel = "";
                // A flight level of -1 is written as an empty field.
                if (item.FlightLevel != -1)
                {
                    flightLevel = item.FlightLevel.ToString();
                }
                // Only the first matching entry is removed before the new one is added at the end
                // of the list.
                if (routeList.Any(check))
                {
                    var element = routeList.First(check);
                    routeList.Remove(element);
                }
                // New entries carry only codes, ATC route and flight level; Failed is null, so
                // their Valid field becomes a blank below.
                routeList.Add(new ASRoute.Route { Adep = adep, Dest = dest, ATCRoute = item.ATCRoute, FL = flightLevel, Failed = null });
            }

            Stream inputStream = Assembly.GetAssembly(typeof(MCompanyRouteAdapter)).GetManifestResourceStream("SelnoTix.Domain.ASRoute.Mediator.Adapters.CompanyRouteFormat.xml");

            DataTable outputTable = ASFixedWidthWriter.CreateDataTable(inputStream);
            // The target is a fixed name "ppsroute.pps" in the same folder; FileMode.Create below
            // truncates it.
            string fileName = Path.Combine(m_Path, "ppsroute.pps");
            foreach (ASRoute.Route route in routeList)
            {
            
                try
                {
                    DataRow row = outputTable.NewRow();
                    row["ADEPPoint"] = route.Adep;
                    row["DESTPoint"] = route.Dest;
                    row["FlightLevel"] = route.FL;
                    row["ALT1"] = route.Alt1;
                    row["ALT1FlightLevel"] = route.Alt1FL;
                    row["ALT2"] = route.Alt2;
                    row["ALT2FlightLevel"] = route.Alt2FL;
                    row["Remarks"] = route.Remarks;
                    row["MinFlightLevel"] = route.MinFL;
                    row["MaxFlightLevel"] = route.MaxFL;
                    row["DayOfWeek"] = route.DOW;
                    row["DayOfListFlight"] = FormatDate(route.DOLF);
                    row["NavValidFrom"] = FormatDate(route.ValidFrom);
                    row["NavValidTo"] = FormatDate(route.ValidTo);
                    row["NavCycle"] = route.ValidForNAVCycle;
                    row["OperationalValidFrom"] = FormatDate(route.OprValidFrom);
                    row["OperationalValidTo"] = FormatDate(route.OprValidTo);
                    row["RouteDistance"] = route.Distance; 
                    string routeValid = " ";
                    // Null is written as a blank, true as "1" and false as "0".
                    if ((route.Failed != null))
                    {
                        routeValid = (bool)route.Failed ? "1" : "0";
                    }
                    row["Valid"] = routeValid;
                    row["ATCRoute"] = route.ATCRoute;

                    /* Create a route name if is not specified */
                    string name = route.Name;
                    // An unnamed route gets "DEP-DEST"; with IATA identifiers on, the codes come
                    // from the airports of the passed-in routes, not from AirportManager.
                    if (String.IsNullOrEmpty(name))
                    {
                        string ADEPCode = route.Adep;
                        string DESTCode = route.Dest;

                        string ADEPAirportIdentifier = ADEPCode;
                        string DESTAirportIdentifier = DESTCode;

                        var userSettings = global::ASConfiguration.EApplication.GenericInstance.UserInstance(m_User).UserSettings;
                        if (userSettings.UseIATAAirportIdentifiers)
                        {
                            // An existing route whose airport does not appear among the passed-in
                            // routes keeps its ICAO code in the name.
                            EFlightRoute test1 = routes.FirstOrDefault(route1 => route1.DepartureAirport.Airport.Identifier == route.Adep);
                            if (test1 != null && test1.DepartureAirport.Airport != null && test1.DepartureAirport.Airport.Identifier != null && !String.IsNullOrEmpty(test1.DepartureAirport.Airport.IATA))
                            {
                                ADEPAirportIdentifier = test1.DepartureAirport.Airport.IATA;
                            }

                            test1 = routes.FirstOrDefault(route1 => route1.DestinationAirport.Airport.Identifier == route.Dest);
                            if (test1 != null && test1.DestinationAirport.Airport != null && test1.DestinationAirport.Airport.Identifier != null && !String.IsNullOrEmpty(test1.DestinationAirport.Airport.IATA))
                            {
                                DESTAirportIdentifier = test1.DestinationAirport.Airport.IATA;
                            }
                        }
                        name = String.Format("{0}-{1}", ADEPAirportIdentifier, DESTAirportIdentifier);
                    }
                    // Padding to ten characters makes Substring(0, 10) safe; the null checks for
                    // type and variant never fail because both were set to a space just before.
                    name = name.PadRight(10);

                    if (String.IsNullOrEmpty(route.RouteType)) route.RouteType = " ";
                    if (String.IsNullOrEmpty(route.RouteVariant)) route.RouteVariant = " ";
                    row["PPSRouteName"] = String.Format("{0}{1}{2}", name.Substring(0, 10), ((route.RouteType != null) ? route.RouteType.Substring(0, 1) : String.Empty), ((route.RouteVariant != null) ? route.RouteVariant.Substring(0, 1) : String.Empty));

                    outputTable.Rows.Add(row);
                }
                catch (Exception)
                {
                    throw;
                }
            }
            // The layout stream was consumed by CreateDataTable and is rewound before writing.
            using (FileStream fs = new FileStream(fileName, FileMode.Create))
            {
                inputStream.Seek(0, SeekOrigin.Begin);
                ASFixedWidthWriter.WriteFixedWidth(inputStream, outputTable, fs);
            }
        }
        /// <summary>
        /// Formats the date.
        /// </summary>
        /// <param name="date">The date.</param>
        /// <returns></returns>
        /// <failsafe>*False*, if date is null, empty value is returend.</failsafe>
        private String FormatDate(DateTime? date)
        {
            // A date is written as eight digits, year then month then day; null gives an empty
            // string.
            if (date != null)
            {
                return ((DateTime)date).ToString("yyyyMMdd");
            }
            return String.Empty;
        }

        #region Implementation of IMUserDataAdapter

        /// <summary>
        /// Detaches from the reload strategy before cleaning it, so no change event reaches this
        /// adapter afterwards, then empties both caches and the error list. The checksum is left as
        /// it is.
        /// </summary>
        public void Clean()
        {
            if (ReloadStrategy != null)
            {
                /* Unregister the event handler. */
                ReloadStrategy.DataChanged -= ReloadStrategy_DataChanged;
                ReloadStrategy.Clean();
            }

            if (m_CompanyRoutes != null)
            {
                m_CompanyRoutes = Enumerable.Empty<clsStoredRoute>();
            }
            if (m_CompanyRoutes1 != null)
            {
                m_CompanyRoutes1 = Enumerable.Empty<ClsRouteListItem>();
            }

            if (m_RouteFoundationErrors != null)
            {
                m_RouteFoundationErrors.Clear();
            }
        }

        #endregion
    }
}
