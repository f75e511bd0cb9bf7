/*
 * Recomputes a flight specification's MEL (minimum equipment list) specification from MEL items
 * read through a CSV adapter for the user's current account. When the MEL service feature is
 * enabled, the file items are first reconciled with the service's active items, and those
 * responses are cached per tail number for 15 minutes in a static dictionary shared by every
 * instance. Recalculate passes the surviving items through EMelMatcher and then through a fixed
 * sequence of Update steps, each reducing all items to one field by taking the minimum, the
 * maximum, the sum or the first hit. Some steps also write into the flight specification itself:
 * mass limits, ATC equipment strings and aircraft speed deviation. The static helpers at the top
 * turn a finished specification into wrapped caption lines and joined display strings.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Domain.ASMediator.Managers;
using SelnoTix.Domain.ASFlight.Entity.Mel;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.Mel;
using SelnoTix.Domain.ASLocation;
using SelnoTix.Domain.ASLocation.Locator;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASRoute;
using SelnoTix.Utility.ASErrorHandling;
using ConfigurationUtilities;

namespace SelnoTix.Domain.ASFlight.Mediator
{
    public class MMelManager : MBaseUserManager<string, EMel>, IMMelManager
    {
        private readonly IMMelAdapter adapter;
        private static readonly ASLog Log = ASLogManager.Instance.GetLogger(typeof(MMelManager));
        /// <summary>
        /// Holds one active item from the MEL service: the ATA identifier, compared against each
        /// file item's MELItemNumber, and a description that replaces the file item's description.
        /// </summary>
        private class MelServiceDto
        {
            public string AtaIdentifier { get; set; }
            public string Description { get; set; }
        }

        /// <summary>
        /// Static and shared by every user and manager instance, keyed by tail number only.
        /// Dictionary is not thread safe; every read and write locks on the dictionary itself.
        /// </summary>
        private static readonly Dictionary<string, KeyValuePair<DateTime, IEnumerable<MelServiceDto>>> MelServiceCache =
            new Dictionary<string, KeyValuePair<DateTime, IEnumerable<MelServiceDto>>>();

        /// <summary>
        /// Cache entries older than this many minutes are treated as stale and cause a new service
        /// call. An entry synced 14 minutes ago is reused; one synced 16 minutes ago is fetched
        /// again.
        /// </summary>
        private const int ServiceSyncExpirationTimeInMinutes = 15;

        /// <summary>
        /// Returned by both string builders when a specification exists but holds no limitations,
        /// so an empty specification is distinguishable from a null one, which gives an empty
        /// string.
        /// </summary>
        public const string NoMelCdlFound = "NO MEL/CDL";
        /// <summary>
        /// Width passed to WrapLines by GetMelItems for every caption line it builds.
        /// </summary>
        public const int MaxLineLength = 60;

        /// <summary>
        /// The adapter is resolved once, here, from the user's current account, so an account
        /// change after construction is not picked up by this instance.
        /// </summary>
        public MMelManager(global::ASInterfaces.UserInterfaces.IUser user):base(user)
        {
            this.adapter = this.GetAdapter();
        }

        /// <summary>
        /// Factory taking the repository that owns user-specific managers; only its User is used.
        /// </summary>
        public static IMMelManager CreateManagerInstance(IUserSpecificManagersRepository owner)
        {
            return new MMelManager(owner.User);
        }

        public static IMMelManager CreateManagerInstance(global::ASInterfaces.UserInterfaces.IUser user)
        {
            return new MMelManager(user);
        }

        /// <summary>
        /// Resolves the MEL directory for the current account through MMelLocator and builds a CSV
        /// adapter on that path. The cast throws if the locator returns anything other than an
        /// MDirectoryAddress.
        /// </summary>
        private IMMelAdapter GetAdapter()
        {
            var locator = new MMelLocator();
            var location = (MDirectoryAddress)locator.ResolveLocation(MMelDefaultLocation.Create(this.User.CurrentAccount));
            return new MMelCsvAdapter(location.Path, this.User);
        }

        /// <summary>
        /// Replaces flightSpec.MelSpecification with a new object built from the currently
        /// applicable MEL items. When keepAdjusted is true, user-adjusted values carry over from
        /// the previous specification. The method returns without changes when the spec, its user
        /// or its aircraft is null.
        /// </summary>
        public void Recalculate(IEFlightSpecification flightSpec, bool keepAdjusted)
        {
            if (flightSpec == null || flightSpec.User == null || flightSpec.Aircraft == null)
            {
                return;
            }

            // GetMels may call the MEL service and marks file items active or inactive before the
            // matcher filters them for this flight.
            var mels = this.GetMels(flightSpec);

            // With no applicable items, the specification and both mass limits are cleared. The
            // direct casts throw unless flightSpec is an EFlightSpecification, which the later
            // steps also assume through their as-casts.
            if (!mels.Any())
            {
                flightSpec.MelSpecification = null;
                ((EFlightSpecification)flightSpec).TakeOffMassLimitMel = null;
                ((EFlightSpecification)flightSpec).LandingMassLimitMel = null;
                return;
            }

            // A fresh specification is built on every run, so any field that no Update step sets
            // stays at the default of EMelSpecification.
            var newMelSpecification = new EMelSpecification();

            // The last warning message id is carried over whether or not keepAdjusted is set, so
            // that warning state survives recalculation.
            if (flightSpec.MelSpecification != null)
            {
                newMelSpecification.LastWarningMessageGuid = flightSpec.MelSpecification.LastWarningMessageGuid;
            }

            // The copied route flight levels matter: UpdateMaxMelRouteFlightLevel keeps an old
            // route entry, including its Valid flag, when the ATC route string is unchanged.
            if (flightSpec.MelSpecification != null && keepAdjusted)
            {
                newMelSpecification.MaxFlightLevelAdjusted = flightSpec.MelSpecification.MaxFlightLevelAdjusted;
                newMelSpecification.PaxLimitAdjusted = flightSpec.MelSpecification.PaxLimitAdjusted;
                newMelSpecification.MaxDestRouteFlightLevel = flightSpec.MelSpecification.MaxDestRouteFlightLevel;
                newMelSpecification.MaxAlt1RouteFlightLevel = flightSpec.MelSpecification.MaxAlt1RouteFlightLevel;
                newMelSpecification.MaxAlt2RouteFlightLevel = flightSpec.MelSpecification.MaxAlt2RouteFlightLevel;
                newMelSpecification.MaxDAltRouteFlightLevel = flightSpec.MelSpecification.MaxDAltRouteFlightLevel;
            }

            // The order of the steps matters. UpdateAtcEquipment10A must run before the RVSM and
            // MNPS steps, because those steps edit AtcEquipment10a.Value in place. The mass steps
            // write their limits onto the flight specification rather than onto
            // newMelSpecification.
            UpdateMaxMelFlightLevel(mels, newMelSpecification, flightSpec as EFlightSpecification);
            UpdateMaxTakeOffMass(mels, newMelSpecification, flightSpec as EFlightSpecification);
            UpdateMaxLandingMass(mels, newMelSpecification, flightSpec as EFlightSpecification);

            // Most of these steps null their field when no item imposes a limit, so a limit
            // dropped from the file or the service disappears on the next recalculation.
            UpdatePaxLimit(mels, newMelSpecification);
            UpdateAirport(mels, newMelSpecification);
            UpdateAtcEquipment10A(mels, newMelSpecification, flightSpec);
            UpdateAtcEquipment10B(mels, newMelSpecification, flightSpec);
            // The RVSM and MNPS steps read flightSpec.Aircraft.ATCInfo.Equipment directly;
            // Recalculate's guard only ensures Aircraft itself is not null.
            UpdateAllowedToFlyRvsm(mels, newMelSpecification, flightSpec);
            UpdateAllowedToFlyMnps(mels, newMelSpecification, flightSpec);
            UpdateEtopsAllowed(mels, newMelSpecification);
            UpdateEtopsMinutes(mels, newMelSpecification);
            UpdateFuelDeviation(mels, newMelSpecification, flightSpec as EFlightSpecification);
            UpdateSpeedDeviation(mels, newMelSpecification, flightSpec as EFlightSpecification);
            UpdateAntiIceAllowed(mels, newMelSpecification);

            // The limitations are built from the same filtered items and assigned last, so the
            // caller sees a complete specification only once the method has finished.
            var melLimitations = GenerateLimitations(mels, flightSpec);
            newMelSpecification.MelLimitations = melLimitations;
            flightSpec.MelSpecification = newMelSpecification;
        }

        /// <summary>
        /// Joins every line from GetMelItems with newlines, including the empty separator after
        /// each limitation. For two limitations, each with one line, the result is "A", newline,
        /// newline, "B", newline. The separator after the final limitation leaves a trailing
        /// newline.
        /// </summary>
        public static string GetMelInfoString(IEMelSpecification melSpecification)
        {
            if (melSpecification == null)
            {
                return string.Empty;
            }

            if (!melSpecification.MelLimitations.Any())
            {
                return NoMelCdlFound;
            }

            var items = GetMelItems(melSpecification);

            var melInfo = string.Empty;
            // A newline is added before every item except the first. An empty item therefore
            // becomes a blank line, because nothing follows the newline added for it.
            foreach (var item in items)
            {
                if (melInfo.Length > 0)
                {
                    melInfo += Environment.NewLine;
                }
                melInfo += item;
            }

            return melInfo;
        }

        /// <summary>
        /// Builds a more compact form: lines within one limitation are joined with ", ", and the
        /// empty separator item ends that limitation with a newline. Items ["MEL/CDL Item: 21-1",
        /// "Remarks: R", "", "MEL/CDL Item: 30-2", ""] give "MEL/CDL Item: 21-1, Remarks: R", a
        /// newline, "MEL/CDL Item: 30-2", a newline.
        /// </summary>
        public static string GetMelItemsString(IEMelSpecification melSpecification)
        {
            if (melSpecification == null)
            {
                return string.Empty;
            }

            if (!melSpecification.MelLimitations.Any())
            {
                return NoMelCdlFound;
            }

            var items = GetMelItems(melSpecification);

            var melInfo = string.Empty;
            var prevIsEmpty = false;
            foreach (var item in items)
            {
                // prevIsEmpty suppresses the comma at the start of the next limitation, so a new
                // limitation starts directly after the newline.
                if (string.IsNullOrEmpty(item))
                {
                    melInfo += Environment.NewLine;
                    prevIsEmpty = true;
                }
                else
                {
                    // melInfo.Length > 0 keeps a comma off the very first item.
                    if (melInfo.Length > 0 && !prevIsEmpty)
                    {
                        melInfo += ", ";
                    }
                    melInfo += item;
                    prevIsEmpty = false;
                }
            }

            return melInfo;
        }

        /// <summary>
        /// Flattens each limitation into captioned, wrapped lines in a fixed order: item number,
        /// remarks, description, limitations. Null or empty fields produce no lines, and each
        /// limitation is followed by one empty string that both string builders use as a boundary.
        /// </summary>
        public static List<string> GetMelItems(IEMelSpecification melSpecification)
        {
            var items = new List<string>();
            if (melSpecification == null)
            {
                return items;
            }

            foreach (var limitation in melSpecification.MelLimitations)
            {
                items.AddRange(WrapLines(limitation.MelItemNo, MaxLineLength, "MEL/CDL Item"));
                items.AddRange(WrapLines(limitation.Remarks, MaxLineLength, "Remarks"));
                items.AddRange(WrapLines(limitation.Description, MaxLineLength, "Description"));
                items.AddRange(WrapLines(limitation.Limitation, MaxLineLength, "Limitations"));
                // This empty entry is the limitation boundary that GetMelInfoString turns into a
                // blank line and GetMelItemsString into a line break.
                items.Add(string.Empty);
            }

            return items;
        }

        /// <summary>
        /// Returns no lines for null or empty text. Otherwise it prefixes the first line with
        /// "header: " when a header is given and breaks longer text at single spaces.
        /// </summary>
        public static IEnumerable<string> WrapLines(string text, int maxLineLength, string header = null)
        {
            if (string.IsNullOrEmpty(text))
            {
                return new List<string>();
            }

            // The caption is added to the first line only; continuation lines carry no header.
            var caption = string.IsNullOrEmpty(header) ? string.Empty : header + ": ";

            // This length test ignores the caption, so a single line can reach maxLineLength plus
            // the caption length. With 60 and "Remarks: ", a 60-character remark becomes one
            // 69-character line.
            if (text.Length <= maxLineLength)
            {
                return new List<string>(new[] {$"{caption}{text}"});
            }

            // Words are split on single spaces only; consecutive spaces yield empty words, which
            // still receive a separating space.
            var words = text.Split(new[] {' '});
            var lines = new List<string>();
            var line = caption;
            foreach (var word in words)
            {
                // A line is closed only after it has reached maxLineLength, so a closed line is
                // usually longer than the limit by up to one word. Text is never cut inside a
                // word.
                if (line.Length >= maxLineLength)
                {
                    lines.Add(line);
                    line = string.Empty;
                }

                if (!string.IsNullOrEmpty(line)) line += " ";
                line += word;
            }

            if (!string.IsNullOrEmpty(line))
            {
                lines.Add(line);
            }

            return lines;
        }

        /// <summary>
        /// Returns the MEL items that apply to this flight. It reads all items from the CSV
        /// adapter, lets the service's active list override the file's IsActive flags when the
        /// service answered, keeps the active items and lets EMelMatcher select those matching the
        /// flight.
        /// </summary>
        private IEnumerable<IEMel> GetMels(IEFlightSpecification flightSpec)
        {
            var fileMels = adapter.GetMels();
            var activeMels = GetActiveMelsFromService(flightSpec.Aircraft.TailNumber, flightSpec.User);
            // A null result means the service is disabled, failed, or returned a cached null, and
            // in each case the file's own IsActive flags decide.
            if (activeMels != null)
            {
                // Every file item whose TailNumber contains this aircraft's tail number is first
                // deactivated, so only items the service reports can end up active for it. The
                // match uses Contains, so a tail number that is a substring of a longer one also
                // matches.
                fileMels.Where(x => x.TailNumber != null && x.TailNumber.Contains(flightSpec.Aircraft.TailNumber)).ToList().ForEach(x => x.IsActive = false);
                foreach (var activeMel in activeMels)
                {
                    // Activation matches only on item number equal to AtaIdentifier, not on tail
                    // number, and every file item with that number is activated and given the
                    // service description. These flag changes are made on the objects returned by
                    // the adapter.
                    foreach (var mel in fileMels.Where(x => x.MELItemNumber == activeMel.AtaIdentifier).ToList())
                    {
                        mel.IsActive = true;
                        mel.Description = activeMel.Description;
                    }
                }
            }

            // ToList fixes the selection after the flag changes above, before the matcher
            // enumerates it.
            var matchingMels = fileMels.Where(x => x.IsActive).ToList();
            return FilterMelsWithMatcher(flightSpec, matchingMels);
        }

        /// <summary>
        /// Returns an empty list for a null spec. The as-cast passes null to the matcher when
        /// flightSpec is not an EFlightSpecification.
        /// </summary>
        private IEnumerable<IEMel> FilterMelsWithMatcher(IEFlightSpecification flightSpec, IEnumerable<IEMel> mels)
        {
            if (flightSpec == null)
            {
                return new List<IEMel>();
            }
            EMelMatcher matcher = new EMelMatcher(mels);
            return matcher.GetMels(flightSpec as EFlightSpecification);
        }

        /// <summary>
        /// Returns the service's active items for a tail number, served from the static cache while
        /// the entry is fresh. It returns null when the feature flag is off or when anything
        /// throws, including a configuration lookup or the web call.
        /// </summary>
        private static IEnumerable<MelServiceDto> GetActiveMelsFromService(string tailNo, global::ASInterfaces.UserInterfaces.IUser user)
        {
            try
            {
                // The freshness check and the read share one lock because Dictionary is not thread
                // safe. The fetch below runs outside the lock, so concurrent callers for the same
                // tail can each call the service, and the later SetLastServiceUpdate overwrites
                // the earlier one.
                lock (MelServiceCache)
                {
                    if (MelSpecificationIsInSyncWithService(tailNo))
                    {
                        var cachedResponse = MelServiceCache[tailNo];
                        return cachedResponse.Value;
                    }
                }
                
                // When the feature is disabled, nothing is cached, and every call reads the
                // configuration again.
                IEnumerable<MelServiceDto> result = null;
                var config = ConfigurationHelper.GetConfiguration(user);
                if (config.Features.MelServiceEnabledBool)
                {
                    Log.Debug("MEL Service: Start fetching data.");
                    var response = Foundation.ASWebServices.WebServiceFactoryFacade.GetMelDataDataService(user).GetActiveMelItems(tailNo);
                    Log.Debug("MEL Service: Done fetching data.");
                    // Select is deferred, so the cache stores a query over response.Items. New
                    // DTOs are created each time the cached value is enumerated, and a null Items
                    // collection would throw only when the query is enumerated.
                    result = response.Items.Select(x => new MelServiceDto {AtaIdentifier = x.AtaIdentifier, Description = x.Description});
                    SetLastServiceUpdate(tailNo, result);
                }

                return result;
            }
            catch (Exception e)
            {
                // The exception is logged and swallowed so that recalculation falls back to the
                // file's own flags instead of failing.
                Log.Warning("Could not Sync Mel specification with service.", e);
                return null;
            }
        }

        /// <summary>
        /// Stores or replaces the cache entry with the current local time, under the same lock as
        /// the readers. Whether the key exists only decides between Add and the indexer; the stored
        /// value is the same either way.
        /// </summary>
        private static void SetLastServiceUpdate(string tailNo, IEnumerable<MelServiceDto> activeMels)
        {
            lock (MelServiceCache)
            {
                if (!MelServiceCache.ContainsKey(tailNo))
                {
                    MelServiceCache.Add(tailNo, new KeyValuePair<DateTime, IEnumerable<MelServiceDto>>(DateTime.Now, activeMels));
                    return;
                }

                MelServiceCache[tailNo] = new KeyValuePair<DateTime, IEnumerable<MelServiceDto>>(DateTime.Now, activeMels);
            }
        }

        /// <summary>
        /// Must be called while holding the MelServiceCache lock, as GetActiveMelsFromService does.
        /// Returns true only when an entry exists and is at most ServiceSyncExpirationTimeInMinutes
        /// old by DateTime.Now. A cached null result also counts as in sync.
        /// </summary>
        private static bool MelSpecificationIsInSyncWithService(string tailNo)
        {
            if (!MelServiceCache.ContainsKey(tailNo))
            {
                return false;
            }

            var lastSync = MelServiceCache[tailNo];
            var diff = DateTime.Now - lastSync.Key;
            if (diff.TotalMinutes > ServiceSyncExpirationTimeInMinutes)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Builds one display limitation per applicable item; the limitation text is composed from
        /// that item's own restrictions. ToList creates the objects once, so later reads see the
        /// same instances.
        /// </summary>
        private static IEnumerable<IEMelLimitation> GenerateLimitations(IEnumerable<IEMel> mels, IEFlightSpecification flightSpec)
        {
            return mels.Select(x =>
                new EMelLimitation
                {
                    MelItemNo = x.MELItemNumber, Remarks = x.Remarks,
                    Limitation = GetLimitationDescription(x, flightSpec), Description = x.Description
                }).ToList();
        }

        /// <summary>
        /// Lists every restriction of one item, separated by ", ". Numeric limits appear only when
        /// they are positive, nullable deviations only when they have a value, and capability flags
        /// only when they are false. An item with MaxFlightLevel 290, PaxLimit 100 and all flags
        /// true yields "Max FL is 290, Max PAX is 100".
        /// </summary>
        private static string GetLimitationDescription(IEMel mel, IEFlightSpecification flightSpec)
        {
            if (mel == null)
            {
                return string.Empty;
            }

            var limitations = new List<string>();
            if (mel.MaxFlightLevel > 0)
            {
                limitations.Add($"Max FL is {mel.MaxFlightLevel}");
            }
            if (mel.MaxTakeOffMass > 0)
            {
                limitations.Add($"Max Takeoff Mass is {mel.MaxTakeOffMass}");
            }
            if (mel.MaxLandingMass > 0)
            {
                limitations.Add($"Max Landing Mass is {mel.MaxLandingMass}");
            }
            if (mel.PaxLimit > 0)
            {
                limitations.Add($"Max PAX is {mel.PaxLimit}");
            }
            if (!string.IsNullOrEmpty(mel.Airport))
            {
                // The airport label is DEP, DEST, ALTN1, ALTN2 or T/O ALTN. When no flight airport
                // matches, the helper returns null, and the interpolation prints nothing in its
                // place.
                limitations.Add($"Aerodrome {GetAirportLimitationDescription(mel.Airport, flightSpec)} not accessible ({mel.Airport})");
            }
            if (!string.IsNullOrEmpty(mel.ATCEquip10a))
            {
                limitations.Add($"Revised Item 10a is {mel.ATCEquip10a}");
            }
            if (!string.IsNullOrEmpty(mel.ATCEquip10b))
            {
                limitations.Add($"Revised Item 10b is {mel.ATCEquip10b}");
            }
            // Each false capability flag adds its own sentence, so an item that clears RVSM, MNPS,
            // ETOPS and anti-ice produces four entries.
            if (!mel.RVSM)
            {
                limitations.Add("Not able to fly in RVSM");
            }
            if (!mel.MNPS)
            {
                limitations.Add("Not able to fly in MNPS");
            }
            if (!mel.ETOPS)
            {
                limitations.Add("Not able to fly ETOPS");
            }
            if (mel.ETOPSMin > 0)
            {
                limitations.Add($"Decrease the ETOPS minutes by {mel.ETOPSMin}");
            }
            if (mel.AddFuelDev.HasValue)
            {
                limitations.Add($"Fuel deviation {mel.AddFuelDev} %");
            }
            if (mel.SpeedDev.HasValue)
            {
                limitations.Add($"Speed deviation {mel.SpeedDev} %");
            }
            if (!mel.AntiIce)
            {
                limitations.Add("Not able to use Icing operation");
            }

            // An item with no restriction gives an empty string rather than null.
            return limitations.Count > 0 ? string.Join(", ", limitations) : string.Empty;
        }

        /// <summary>
        /// Names the first flight airport whose identifier matches the MEL airport pattern, checked
        /// in the order departure, destination, alternate 1, alternate 2, takeoff alternate.
        /// Airports that are null or have no identifier are skipped, and null is returned when
        /// nothing matches.
        /// </summary>
        private static string GetAirportLimitationDescription(string airport, IEFlightSpecification flightSpec)
        {
            if (string.IsNullOrEmpty(airport) || flightSpec == null)
            {
                return null;
            }

            if (flightSpec.DepartureAirport != null &&
                !String.IsNullOrEmpty(flightSpec.DepartureAirport.Identifier))
            {
                var depAirportIdentifier = flightSpec.DepartureAirport.Identifier;
                if (CompareStringsWithWildcards(airport, depAirportIdentifier))
                {
                    return "DEP";
                }
            }

            if (flightSpec.DestinationAirport != null &&
                !String.IsNullOrEmpty(flightSpec.DestinationAirport.Identifier))
            {
                var destAirportIdentifier = flightSpec.DestinationAirport.Identifier;
                if (CompareStringsWithWildcards(airport, destAirportIdentifier))
                {
                    return "DEST";
                }
            }

            if (flightSpec.ALT1 != null &&
                !String.IsNullOrEmpty(flightSpec.ALT1.Identifier))
            {
                var alt1AirportIdentifier = flightSpec.ALT1.Identifier;
                if (CompareStringsWithWildcards(airport, alt1AirportIdentifier))
                {
                    return "ALTN1";
                }
            }

            if (flightSpec.ALT2 != null &&
                !String.IsNullOrEmpty(flightSpec.ALT2.Identifier))
            {
                var alt2AirportIdentifier = flightSpec.ALT2.Identifier;
                if (CompareStringsWithWildcards(airport, alt2AirportIdentifier))
                {
                    return "ALTN2";
                }
            }

            if (flightSpec.DALT != null &&
                !String.IsNullOrEmpty(flightSpec.DALT.Identifier))
            {
                var daltAirportIdentifier = flightSpec.DALT.Identifier;
                if (CompareStringsWithWildcards(airport, daltAirportIdentifier))
                {
                    return "T/O ALTN";
                }
            }

            return null;
        }

        /// <summary>
        /// Compares a MEL airport pattern s1 against an airport identifier s2. A plain pattern
        /// requires an exact, case-sensitive match. A leading "$" or a trailing "#" requires s2 to
        /// start with the remaining text. A trailing "*" also requires equal length, so each "*"
        /// stands for one character.
        /// </summary>
        private static bool CompareStringsWithWildcards(string s1, string s2)
        {

            if (string.IsNullOrEmpty(s1) || string.IsNullOrEmpty(s2))
            {
                return false;
            }

            // Trailing "#" or "*" and a leading "$" are the only markers; patterns without them
            // fall through to an exact comparison.
            if (!s1.EndsWith("#") && !s1.EndsWith("*") && !s1.StartsWith("$"))
            {
                return s1.Equals(s2);
            }

            // Trim removes the marker from both ends, so "$EG" and "EG$" both reduce to "EG" and
            // match "EGLL". The "$" test is checked first when a pattern carries more than one
            // marker.
            if (s1.StartsWith("$"))
            {
                var s1Trimmed = s1.Trim(new char[] { '$' });
                return s2.StartsWith(s1Trimmed);
            }

            if (s1.EndsWith("#"))
            {
                var s1Trimmed = s1.Trim(new char[] { '#' });
                return s2.StartsWith(s1Trimmed);
            }

            // Example: "EG**" against "EGLL" has equal length and prefix "EG", so it matches;
            // against "EGL" the length differs, so it does not.
            if (s1.EndsWith("*"))
            {
                var s1Trimmed = s1.Trim(new char[] { '*' });
                if (s1.Length != s2.Length)
                {
                    return false;
                }

                return s2.StartsWith(s1Trimmed);
            }

            return true;
        }

        /// <summary>
        /// Removes every occurrence of one equipment code from the MEL's 10a string when one is
        /// given, otherwise from the aircraft's current equipment. For "SDGRWX", removing "W" gives
        /// "SDGRX". A null base string makes Replace throw.
        /// </summary>
        private static string ModifyAtcEquipment10A(string remove, string atcEquipment10A, string melItem10A)
        {
            string targetString = atcEquipment10A;
            if (!string.IsNullOrEmpty(melItem10A))
            {
                targetString = melItem10A;
            }

            targetString = targetString.Replace(remove, "");
            return targetString;
        }

        /// <summary>
        /// Sets MaxFlightLevel to the lowest positive value across items, keeping the remark and
        /// item number of the item that set it. It then rebuilds the route entries for destination,
        /// both alternates and the takeoff alternate against that level.
        /// </summary>
        private static void UpdateMaxMelFlightLevel(IEnumerable<IEMel> mels, IEMelSpecification melSpecification,
            EFlightSpecification flightSpec)
        {
            if (!mels.Any())
            {
                melSpecification.MaxFlightLevel = null;
                melSpecification.MaxFlightLevelAdjusted = null;
            }
            else
            {
                var remarks = string.Empty;
                var melItem = string.Empty;
                var maxFlightLevel = 0;
                var hasMaxFlightLevel = false;

                foreach (var mel in mels)
                {
                    if (mel.MaxFlightLevel > 0)
                    {
                        hasMaxFlightLevel = true;
                        // Items with 0 or less impose no limit. Items giving 350, 0 and 290 result
                        // in 290 from the third item; on ties the earlier item is kept.
                        if (maxFlightLevel == 0 || mel.MaxFlightLevel < maxFlightLevel)
                        {
                            maxFlightLevel = mel.MaxFlightLevel;
                            remarks = mel.Remarks;
                            melItem = mel.MELItemNumber;
                        }
                    }
                }

                // When no item limits the level, both the level and the adjusted value are
                // cleared, but the route entries keep whatever was copied from the previous
                // specification.
                if (!hasMaxFlightLevel)
                {
                    melSpecification.MaxFlightLevel = null;
                    melSpecification.MaxFlightLevelAdjusted = null;
                    return;
                }

                melSpecification.MaxFlightLevel = new EMelInteger { Value = maxFlightLevel, Remark = remarks, MELItemNumber = melItem };

                // Each call receives the previous route entry, which Recalculate copied when
                // keepAdjusted was set, so an unchanged route keeps its earlier result.
                melSpecification.MaxDestRouteFlightLevel = UpdateMaxMelRouteFlightLevel(melSpecification, maxFlightLevel, melSpecification.MaxDestRouteFlightLevel, flightSpec, flightSpec.FlightRoute);
                melSpecification.MaxAlt1RouteFlightLevel = UpdateMaxMelRouteFlightLevel(melSpecification, maxFlightLevel, melSpecification.MaxAlt1RouteFlightLevel, flightSpec, flightSpec.ALT1Route);
                melSpecification.MaxAlt2RouteFlightLevel = UpdateMaxMelRouteFlightLevel(melSpecification, maxFlightLevel, melSpecification.MaxAlt2RouteFlightLevel, flightSpec, flightSpec.ALT2Route);
                melSpecification.MaxDAltRouteFlightLevel = UpdateMaxMelRouteFlightLevel(melSpecification, maxFlightLevel, melSpecification.MaxDAltRouteFlightLevel, flightSpec, flightSpec.DALTRoute);
            }
        }

        /// <summary>
        /// Returns the MEL route entry for one route. It is null when there is no MEL level or no
        /// route. The previous entry is kept when the filed ATC route string is empty or unchanged.
        /// Otherwise a new entry is created that is valid unless a waypoint flies above the MEL
        /// level.
        /// </summary>
        private static IEMelRoute UpdateMaxMelRouteFlightLevel(IEMelSpecification melSpecification, int maxInitialFlightLevel, IEMelRoute iMaxRouteFlightLevel, EFlightSpecification iFlightSpec, EFlightRoute iRoute)
        {
            IEMelRoute returnvalue = iMaxRouteFlightLevel;

            if (melSpecification.MaxFlightLevel != null && iRoute != null)
            {
                // The previous entry's Value is the ATC route string from the last recalculation;
                // comparing the strings decides whether validity must be recomputed.
                var oldString = returnvalue != null ? returnvalue.Value : "";
                var newString = iFlightSpec.GetATCRoute(iRoute,iFlightSpec.UseSpecifiedATCRoutingForFiling);

                // An empty route string leaves the previous entry in place even if it is null.
                if (!string.IsNullOrEmpty(newString)
                    && !newString.Equals(oldString))
                {
                    returnvalue = new EMelRoute { Value = newString, Remark = melSpecification.MaxFlightLevel.Remark, MELItemNumber = melSpecification.MaxFlightLevel.MELItemNumber, Valid = true };

                    if (iRoute != null && iRoute.RouteWaypoints != null && iRoute.RouteWaypoints.Any())
                    {
                        int curFl = 0;
                        foreach (var wpt in iRoute.RouteWaypoints)
                        {
                            try
                            {
                                // Only waypoint levels that parse as plain integers are checked,
                                // so a value such as "F310" is skipped. With a MEL maximum of 290,
                                // a waypoint "310" marks the route invalid, while "290" does not.
                                if (int.TryParse(wpt.FlightLevel, out curFl))
                                    if (curFl > maxInitialFlightLevel)
                                    {
                                        returnvalue.Valid = false;
                                        break;
                                    }
                            }
                            catch (Exception)
                            {; }
                        }
                    }
                }
            }
            else
            {
                returnvalue = null;
            }

            return returnvalue;
        }

        /// <summary>
        /// The MEL specification's MaxTakeOffMass is reset and stays null; the limit is stored only
        /// on the flight specification, as a mass in the aircraft type's weight unit.
        /// </summary>
        private static void UpdateMaxTakeOffMass(IEnumerable<IEMel> mels, IEMelSpecification melSpecification,
            EFlightSpecification flightSpec)
        {
            // Both values are cleared first, so a takeoff mass limit from a previous recalculation
            // disappears when no item sets one any more.
            melSpecification.MaxTakeOffMass = null;
            flightSpec.TakeOffMassLimitMel = null;

            if (mels.Any())
            {
                var maxTakeOffMass = 0;

                foreach (var mel in mels)
                {
                    // Like flight level, the lowest positive mass across items is kept. Example: 60000
                    // and 58000 give 58000, expressed in the aircraft type's weight unit.
                    if (mel.MaxTakeOffMass > 0 && (maxTakeOffMass == 0 || mel.MaxTakeOffMass < maxTakeOffMass))
                    {
                        maxTakeOffMass = mel.MaxTakeOffMass;
                    }
                }

                if (maxTakeOffMass > 0 && flightSpec.Aircraft != null)
                {
                    var massMel = Utility.ASUnits.ASMass.ASMass.Create(maxTakeOffMass, flightSpec.Aircraft.Type.WeightUnit);
                    flightSpec.TakeOffMassLimitMel = massMel;
                }
            }
        }

        /// <summary>
        /// Same reduction as takeoff mass: the lowest positive MaxLandingMass is stored on
        /// flightSpec.LandingMassLimitMel, and the specification's own field stays null. With 52000
        /// and 50000, the limit becomes 50000.
        /// </summary>
        private static void UpdateMaxLandingMass(IEnumerable<IEMel> mels, IEMelSpecification melSpecification,
            EFlightSpecification flightSpec)
        {
            melSpecification.MaxLandingMass = null;
            flightSpec.LandingMassLimitMel = null;

            if (mels.Any())
            {
                var maxLandingMass = 0;

                foreach (var mel in mels)
                {
                    if (mel.MaxLandingMass > 0 && (maxLandingMass == 0 || mel.MaxLandingMass < maxLandingMass))
                    {
                        maxLandingMass = mel.MaxLandingMass;
                    }
                }

                if (maxLandingMass > 0 && flightSpec.Aircraft != null)
                {
                    var massMel = Utility.ASUnits.ASMass.ASMass.Create(maxLandingMass, flightSpec.Aircraft.Type.WeightUnit);
                    flightSpec.LandingMassLimitMel = massMel;
                }
            }
        }

        /// <summary>
        /// Sets PaxLimit to the lowest positive limit, with the remark and item number of the item
        /// that set it.
        /// </summary>
        private static void UpdatePaxLimit(IEnumerable<IEMel> mels, IEMelSpecification melSpecification)
        {
            if (!mels.Any())
            {
                melSpecification.PaxLimit = null;
                melSpecification.PaxLimitAdjusted = null;
            }
            else
            {
                var remarks = string.Empty;
                var melItem = string.Empty;
                var paxLimit = 0;

                foreach (var mel in mels)
                {
                    // Pax limit also keeps the lowest positive value; zero everywhere means no limit.
                    if (mel.PaxLimit > 0 && (paxLimit == 0 || mel.PaxLimit < paxLimit))
                    {
                        paxLimit = mel.PaxLimit;
                        remarks = mel.Remarks;
                        melItem = mel.MELItemNumber;
                    }
                }

                // PaxLimitAdjusted is cleared only when no limit exists; otherwise the value
                // copied under keepAdjusted is kept next to the new limit.
                if (paxLimit == 0)
                {
                    melSpecification.PaxLimit = null;
                    melSpecification.PaxLimitAdjusted = null;
                }
                else
                {
                    melSpecification.PaxLimit = new EMelInteger {Value = paxLimit, Remark = remarks, MELItemNumber = melItem};
                }
            }
        }

        /// <summary>
        /// Takes the first item that names an airport; later airport items do not appear in this
        /// field, though each still shows in its own limitation text.
        /// </summary>
        private static void UpdateAirport(IEnumerable<IEMel> mels, IEMelSpecification melSpecification)
        {
            if (!mels.Any())
            {
                melSpecification.Airport = null;
            }
            else
            {
                melSpecification.Airport = null;
                foreach (var mel in mels)
                {
                    if (!string.IsNullOrEmpty(mel.Airport))
                    {
                        melSpecification.Airport = new EMelString{Value = mel.Airport, Remark = mel.Remarks, MELItemNumber = mel.MELItemNumber};
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Takes the first item with a revised 10a string and also writes it into the equipment of
        /// the aircraft state's aircraft, when an aircraft state exists.
        /// </summary>
        private static void UpdateAtcEquipment10A(IEnumerable<IEMel> mels, IEMelSpecification melSpecification, IEFlightSpecification flightSpec)
        {
            if (!mels.Any())
            {
                melSpecification.AtcEquipment10a = null;
            }
            else
            {
                melSpecification.AtcEquipment10a = null;
                foreach (var mel in mels)
                {
                    if (!string.IsNullOrEmpty(mel.ATCEquip10a))
                    {
                        melSpecification.AtcEquipment10a = new EMelString{Value = mel.ATCEquip10a, Remark = mel.Remarks, MELItemNumber = mel.MELItemNumber};
                        // Only AircraftState is null-checked; its Aircraft and ATCInfo must be
                        // present.
                        if (flightSpec.AircraftState != null)
                        {
                            flightSpec.AircraftState.Aircraft.ATCInfo.Equipment = melSpecification.AtcEquipment10a.Value;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Mirrors the 10a step for the 10b string, which is written into the SSR field of the
        /// aircraft state's aircraft.
        /// </summary>
        private static void UpdateAtcEquipment10B(IEnumerable<IEMel> mels, IEMelSpecification melSpecification, IEFlightSpecification flightSpec)
        {

            if (!mels.Any())
            {
                melSpecification.AtcEquipment10b = null;
            }
            else
            {
                melSpecification.AtcEquipment10b = null;
                foreach (var mel in mels)
                {
                    if (!string.IsNullOrEmpty(mel.ATCEquip10b))
                    {
                        melSpecification.AtcEquipment10b = new EMelString{Value = mel.ATCEquip10b, Remark = mel.Remarks, MELItemNumber = mel.MELItemNumber};
                        if (flightSpec.AircraftState != null)
                        {
                            flightSpec.AircraftState.Aircraft.ATCInfo.SSR = melSpecification.AtcEquipment10b.Value;
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Records the first item that disallows RVSM. If a later item disallows it, the null
        /// written for earlier permitting items is replaced, so the outcome is that first item or
        /// null. When one is found, "W" is removed from the equipment string.
        /// </summary>
        private static void UpdateAllowedToFlyRvsm(IEnumerable<IEMel> mels, IEMelSpecification melSpecification, IEFlightSpecification flightSpec)
        {
            if (!mels.Any())
            {
                melSpecification.AllowedToFlyRvsm = null;
            }
            else
            {
                foreach (var mel in mels)
                {
                    if (!mel.RVSM)
                    {
                        melSpecification.AllowedToFlyRvsm = new EMelBool {Value = false, Remark = mel.Remarks, MELItemNumber = mel.MELItemNumber};
                        var currentEquipment = flightSpec.Aircraft.ATCInfo.Equipment;
                        string modifiedEquipment;
                        if (melSpecification.AtcEquipment10a != null)
                        {
                            // The 10a value from UpdateAtcEquipment10A is edited in place, so the
                            // stored MEL value and the aircraft state equipment both lose the
                            // code.
                            modifiedEquipment = ModifyAtcEquipment10A("W", currentEquipment, melSpecification.AtcEquipment10a.Value);
                            melSpecification.AtcEquipment10a.Value = modifiedEquipment;
                        }
                        else
                        {
                            modifiedEquipment = ModifyAtcEquipment10A("W", currentEquipment, null);
                        }

                        if (flightSpec.AircraftState != null && modifiedEquipment != null)
                        {
                            flightSpec.AircraftState.Aircraft.ATCInfo.Equipment = modifiedEquipment;
                        }
                        break;
                    }
                    
                        // This runs only for items that allow RVSM, because the branch above
                        // breaks. Its value survives only when no item disallows RVSM.
                        melSpecification.AllowedToFlyRvsm = null;
                    
                }
            }
        }

        /// <summary>
        /// Same pattern as RVSM for MNPS: the first item disallowing it is recorded and "X" is
        /// removed from the equipment string. Running after the RVSM step, a shared 10a value can
        /// lose both codes, for example "SDGRWX" becomes "SDGR".
        /// </summary>
        private static void UpdateAllowedToFlyMnps(IEnumerable<IEMel> mels, IEMelSpecification melSpecification, IEFlightSpecification flightSpec)
        {
            if (!mels.Any())
            {
                melSpecification.AllowedToFlyMnps = null;
            }
            else
            {
                foreach (var mel in mels)
                {
                    if (!mel.MNPS)
                    {
                        melSpecification.AllowedToFlyMnps = new EMelBool {Value = false, Remark = mel.Remarks, MELItemNumber = mel.MELItemNumber};
                        var currentEquipment = flightSpec.Aircraft.ATCInfo.Equipment;
                        string modifiedEquipment;
                        if (melSpecification.AtcEquipment10a != null)
                        {
                            modifiedEquipment = ModifyAtcEquipment10A("X", currentEquipment, melSpecification.AtcEquipment10a.Value);
                            melSpecification.AtcEquipment10a.Value = modifiedEquipment;
                        }
                        else
                        {
                            modifiedEquipment = ModifyAtcEquipment10A("X", currentEquipment, null);
                        }

                        if (flightSpec.AircraftState != null && modifiedEquipment != null)
                        {
                            flightSpec.AircraftState.Aircraft.ATCInfo.Equipment = modifiedEquipment;
                        }
                        break;
                    }
                    
                        melSpecification.AllowedToFlyMnps = null;
                    
                }
            }
        }

        /// <summary>
        /// Records the first item that disallows ETOPS, or null when every item allows it.
        /// </summary>
        private static void UpdateEtopsAllowed(IEnumerable<IEMel> mels, IEMelSpecification melSpecification)
        {
            if (!mels.Any())
            {
                melSpecification.EtopsAllowed = null;
            }
            else
            {
                foreach (var mel in mels)
                {
                    if (!mel.ETOPS)
                    {
                        melSpecification.EtopsAllowed = new EMelBool {Value = false, Remark = mel.Remarks, MELItemNumber = mel.MELItemNumber};
                        break;
                    }
                    
                        melSpecification.EtopsAllowed = null;
                    
                }
            }
        }

        /// <summary>
        /// Keeps the largest positive ETOPS reduction with its item's remark and item number. Items
        /// giving 30 and 60 result in 60; all zeros result in null.
        /// </summary>
        private static void UpdateEtopsMinutes(IEnumerable<IEMel> mels, IEMelSpecification melSpecification)
        {
            if (!mels.Any())
            {
                melSpecification.EtopsMinutes = null;
            }
            else
            {
                var remarks = string.Empty;
                var melItem = string.Empty;
                var etopsMin = 0;

                foreach (var mel in mels)
                {
                    if (mel.ETOPSMin > etopsMin)
                    {
                        etopsMin = mel.ETOPSMin;
                        remarks = mel.Remarks;
                        melItem = mel.MELItemNumber;
                    }
                }

                if (etopsMin == 0)
                {
                    melSpecification.EtopsMinutes = null;
                }
                else
                {
                    melSpecification.EtopsMinutes = new EMelInteger {Value = etopsMin, Remark = remarks, MELItemNumber = melItem};
                }
            }
        }

        /// <summary>
        /// Adds up every item's fuel deviation and joins their remarks and item numbers with " + ".
        /// Items with 3 and 2 give 5 with item numbers "21-1 + 30-2". The flightSpec parameter is
        /// not used here.
        /// </summary>
        private static void UpdateFuelDeviation(IEnumerable<IEMel> mels, IEMelSpecification melSpecification, EFlightSpecification flightSpec)
        {
            if (!mels.Any())
            {
                melSpecification.AddFuelDeviation = null;
            }
            else
            {
                var remarks = string.Empty;
                var melItem = string.Empty;
                var addFuelDev = 0;

                foreach (var mel in mels)
                {
                    if (mel.AddFuelDev.HasValue)
                    {
                        addFuelDev += mel.AddFuelDev.Value;
                        // An item with an empty remark is not joined, and the next remark restarts
                        // the chain.
                        remarks = string.IsNullOrEmpty(remarks) ? mel.Remarks : $"{remarks} + {mel.Remarks}";
                        melItem = string.IsNullOrEmpty(melItem) ? mel.MELItemNumber : $"{melItem} + {mel.MELItemNumber}";
                    }
                }

                // A sum of zero clears the field even when items contributed, as +2 and -2 do.
                if (addFuelDev == 0)
                {
                    melSpecification.AddFuelDeviation = null;
                }
                else
                {
                    melSpecification.AddFuelDeviation = new EMelInteger {Value = addFuelDev, Remark = remarks, MELItemNumber = melItem};
                }
            }
        }

        /// <summary>
        /// Keeps the largest speed deviation among items that define one. After storing it, it
        /// lowers the flight's AircraftSpeedDeviation to that value when the aircraft's value is
        /// higher.
        /// </summary>
        private static void UpdateSpeedDeviation(IEnumerable<IEMel> mels, IEMelSpecification melSpecification, EFlightSpecification flightSpec)
        {
            if (!mels.Any())
            {
                melSpecification.SpeedDeviation = null;
            }
            else
            {
                var remarks = string.Empty;
                var melItem = string.Empty;
                var speedDev = 0;
                bool firstCompare = true;

                foreach (var mel in mels)
                {
                    if (mel.SpeedDev.HasValue)
                    {
                        // The first defined value seeds the comparison, so negative values are
                        // kept correctly. Items giving -5 and -2 result in -2, where a zero seed
                        // would have kept 0.
                        if (firstCompare)
                        {
                            firstCompare = false;
                            speedDev = mel.SpeedDev.Value;
                            remarks = mel.Remarks;
                            melItem = mel.MELItemNumber;
                        }

                        if (mel.SpeedDev > speedDev)
                        {
                            speedDev = mel.SpeedDev.Value;
                            remarks = mel.Remarks;
                            melItem = mel.MELItemNumber;
                        }
                    }
                }

                if (speedDev == 0)
                {
                    melSpecification.SpeedDeviation = null;
                }
                else
                {
                    melSpecification.SpeedDeviation = new EMelInteger {Value = speedDev, Remark = remarks, MELItemNumber = melItem};
                    if (melSpecification != null && melSpecification.SpeedDeviation != null)
                    {
                        if (melSpecification.SpeedDeviation.Value.HasValue)
                        {
                            var speedDeviationFromMel = melSpecification.SpeedDeviation.Value.Value;
                            // The aircraft value is only ever reduced. With an aircraft deviation
                            // of 3 and an MEL deviation of 1 it becomes 1; with an aircraft
                            // deviation of 0 it stays 0.
                            if (flightSpec.AircraftSpeedDeviation > speedDeviationFromMel)
                            {
                                flightSpec.AircraftSpeedDeviation = speedDeviationFromMel;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Records the first item that disallows icing operation, or null when all items allow it.
        /// </summary>
        private static void UpdateAntiIceAllowed(IEnumerable<IEMel> mels, IEMelSpecification melSpecification)
        {
            if (!mels.Any())
            {
                melSpecification.AntiIceAllowed = null;
            }
            else
            {
                foreach (var mel in mels)
                {
                    if (!mel.AntiIce)
                    {
                        melSpecification.AntiIceAllowed = new EMelBool {Value = false, Remark = mel.Remarks, MELItemNumber = mel.MELItemNumber};
                        break;
                    }
                    
                        melSpecification.AntiIceAllowed = null;
                    
                }
            }
        }

        /// <summary>
        /// MEL items come from the CSV adapter created in the constructor, so these repository
        /// hooks of the base manager all throw NotSupportedException if invoked.
        /// </summary>
        protected override IMLocator GetLocator()
        {
            throw new NotSupportedException();
        }

        protected override MGenericCompositeRepository<string, EMel> GetCompositeRepoType()
        {
            throw new NotSupportedException();
        }

        protected override MGenericRepository<string, EMel> instantiateRepository(IMGenericAdapter<string, EMel> genricAdapter)
        {
            throw new NotSupportedException();
        }

        protected override IMAdapterFactory<string, EMel> getAdapterFacotry()
        {
            throw new NotSupportedException();
        }
    }
}
