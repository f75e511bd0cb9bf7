/*
 * Holds one planned flight as a mutable record of text, number and time fields. Assigning
 * SchTimeDep recomputes STDGroup through SetSTDGroup, which places the departure relative to the
 * current UTC time using a shared Gregorian calendar and Monday-based week numbers. Read-only
 * properties build identifiers from Ident, Adep, Dest, AcftId and the departure time. The class
 * also implements the non-generic IEqualityComparer, which compares any two objects
 * case-insensitively rather than comparing flights. LegacyFlightListMethods writes these
 * properties out as FLT text and fills them from uploaded flights.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using SelnoTix.Legacy.Navigation;
using SelnoTix.Legacy;
using SelnoTix.Flight.Models.Flights;
using SelnoTix.Utilities.ASDesignPatterns;
using System.Runtime.CompilerServices;
using System.Collections.Generic;

namespace SelnoTix.FlightList
{
    /// <summary>
    /// Used to represent a flight from a flight plan
    /// </summary>
    public class LegacyFlightListItem : IEqualityComparer
    {
        /// <summary>
        /// Set in the private constructor to the invariant case-insensitive comparer and used only
        /// by Equals(object, object), so strings differing only in letter case compare equal.
        /// </summary>
        private System.Collections.CaseInsensitiveComparer myComparer;
        /// <summary>
        /// Backing field for SchTimeDep; the setter writes it before calling SetSTDGroup, so a
        /// direct change here would leave STDGroup out of step.
        /// </summary>
        private DateTime pSchTimeDep;
        private int pAcftConf = 4;
        /// <summary>
        /// Aircraft data behind Acft and AcftType; while it is null, AcftType returns an empty
        /// string instead of calling GetACType.
        /// </summary>
        private clsAcftData pAcft;
        private int pFPLSpeed;

        public Guid Gufi { get; set; }

        public FlightListItemStatus Status { get; set; }

        public System.Guid Id { get; set; }

        public bool Dispatched { get; set; }
        public string AcftId { get; set; } = "";
        public int AcftNumber { get; set; } = 1;
        public string Adep { get; set; } = "";
        public string Dest { get; set; } = "";
        public string Alt1 { get; set; } = "";
        public string Alt2 { get; set; } = "";
        public string DAlt { get; set; } = "";
        /// <summary>
        /// Flight levels are kept as text. Because the defaults are "0" rather than empty,
        /// GetFLTFileContent still writes FL and FLA1 lines for an item whose levels were never
        /// set.
        /// </summary>
        public string FL { get; set; } = "0";
        public string FLA1 { get; set; } = "0";
        public string FLA2 { get; set; } = "0";
        public string Ident { get; set; } = "";
        public string Route { get; set; } = "";
        public string DispatchError { get; set; } = "";
        public string ValidationError { get; set; } = "";
        public string Filename { get; set; } = "";
        public string RouteName { get; set; } = "";
        public string RouteRemarks { get; set; } = "";
        public string RouteType { get; set; } = "";
        public string RouteVariant { get; set; } = "";
        public SelnoTix.Legacy.Navigation.clsPosition AdepPosition { get; set; }
        public SelnoTix.Legacy.Navigation.clsPosition DestPosition { get; set; }
        public string Fuel { get; set; } = "";
        public string MinReqFuel { get; set; } = "";
        public string MaxFuel { get; set; } = "";
        public string TakeOffFuel { get; set; } = "";
        public string LandingFuel { get; set; } = "";
        public DateTime SchTimeDep
        {
            get
            {
                return pSchTimeDep;
            }
            set
            {
                pSchTimeDep = value;
                // SetSTDGroup resets STDGroup first, so a later assignment that matches no case
                // leaves 0 rather than the previous group.
                SetSTDGroup(value);
            }
        }
        public DateTime SchTimeArr { get; set; }
        public string CMD { get; set; } = "";
        public string COP { get; set; } = "";
        public string CA1 { get; set; } = "";
        public string CA2 { get; set; } = "";
        public string CA3 { get; set; } = "";
        public string CA4 { get; set; } = "";
        public string CA5 { get; set; } = "";
        public string ACM { get; set; } = "";
        public string ACM2 { get; set; } = "";
        public string Remarks { get; set; } = "";
        public string SchGuidId { get; set; } = "";
        public string ATCCallsign { get; set; } = "";
        public int CrewbriefingId { get; set; }
        public string CustomerMeta { get; set; } = "";
        public string RouteKey { get; set; } = "";
        public int AMEXSYId { get; set; }
        public string FuelPolicyCode { get; set; } = "";
        public string FuelPolicyValue { get; set; } = "";
        public string CompanyFuel { get; set; } = "";

        public string CruiseProfileType { get; set; } = "";

        public int CruiseProfileId { get; set; } = 0;

        public int AcftConfigurationId { get; set; } = 0;

        public bool Selected { get; set; }
        public string CBLogDownloadedBy { get; set; }
        public string CBLogDownloadedTime { get; set; }
        public string CBLogUploadTime { get; set; }
        /// <summary>
        /// Recomputed by GetFlightlogId on every read, so it follows later changes to Ident, Adep
        /// and Dest.
        /// </summary>
        public string FlightLogId
        {
            get
            {
                return GetFlightlogId();
            }
        }

        public string AcftType
        {
            get
            {
                if (pAcft == null) return ""; else return pAcft.GetACType();
            }
        }

        public clsAcftData Acft
        {
            get { return pAcft; }
        }

        public int AcftConf
        {
            get { return pAcftConf; }
            set { pAcftConf = value; }
        }

        public int FPLSpeed
        {
            get { return pFPLSpeed; }
        }

        /// <summary>
        /// Read-only view of CMD; GetFLTFileContent reads this property, not CMD, for the CMD line.
        /// </summary>
        public string Captain
        {
            get { return CMD; }
        }

        /// <summary>
        /// GetFLTFileContent treats "1" as plain cargo and any other non-empty value as distributed
        /// cargo, and falls back to "1" when this is null or empty.
        /// </summary>
        public string LoadType { get; set; } = "1";

        public int TotalPax { get; set; }

        public double TotalLuggage { get; set; }

        public double LastCargoValue { get; set; }

        public int TotalCrew { get; set; }

        public bool ShownInGrid { get; set; }

        /// <summary>
        /// Ident is used when it is not exactly "", otherwise AcftId. A null Ident fails the test
        /// and goes to the else branch, where null concatenates as nothing and the result starts
        /// with "-". Example: Ident "" and AcftId "AC1" from "EKCH" to "ESSA" gives
        /// "AC1-EKCH-ESSA-" followed by the twelve-digit departure stamp.
        /// </summary>
        public string UniqueId
        {
            get
            {
                if (Ident == "") return AcftId + "-" + Adep + "-" + Dest + "-" + SchTimeDep.ToString("yyyyMMddHHmm"); else return Ident + "-" + Adep + "-" + Dest + "-" + SchTimeDep.ToString("yyyyMMddHHmm");
            }
        }

        public string FLT { get; set; }

        /// <summary>
        /// The public flight number (ATC Number)
        /// </summary>
        public string CommercialFlightNumber { get; set; }

        /// <summary>
        /// Written by SetSTDGroup whenever SchTimeDep is assigned; a value set here directly is
        /// replaced on the next SchTimeDep assignment.
        /// </summary>
        public int STDGroup { get; set; }

        public int PaxMale { get; set; }

        public int PaxFemale { get; set; }

        public int PaxChildren { get; set; }

        public int PaxInFant { get; set; }

        public int PaxAdult { get; set; }

        public string AUTOMAN { get; set; }

        public int ScheduleFlightID { get; set; }

        public string CBFlightlogID { get; set; }

        public string UniqueGuidID { get; set; }

        public bool ZZZZAsDep { get; set; }

        public bool ZZZZAsDest { get; set; }

        public string ExternalFlightId { get; set; } = "";

        public string TypeOfFlight { get; set; } = "";

        /// <summary>
        /// The PassthroughDataList meant to actually store the passthroughdata. It is used for internal processing in ASON
        /// </summary>
        public List<string> PassThroughDataList { get; set; } = null;

        public bool AllowCargoOffload { get; set; }

        public bool HasFlightBeenRecalculated { get; set; }

        public string RecalcTime { get; set; }

        public string SIDId { get; set; }

        public string STARId { get; set; }

        public int RouteOptimizationStatusId { get; set; }

        public int RouteOptimizationResultId { get; set; }

        /// <summary>
        /// GetFLTFileContent writes this as ZEROFUELMASS when positive, and also as CARGODISTR for
        /// a non-"1" load type when TotalLuggage is not positive.
        /// </summary>
        public double ZeroFuelMass { get; set; }

        /// <summary>
        /// Shared by the day, month and year helpers so every STDGroup calculation uses the
        /// same calendar settings.
        /// </summary>
        System.Globalization.GregorianCalendar gCalendar = new System.Globalization.GregorianCalendar();

        /// <summary>
        /// Chained by the public constructor, so the comparer and the calendar type are in place
        /// before that constructor assigns SchTimeDep and thereby runs SetSTDGroup.
        /// </summary>
        private LegacyFlightListItem()
        {
            myComparer = CaseInsensitiveComparer.DefaultInvariant;
            gCalendar.CalendarType = System.Globalization.GregorianCalendarTypes.TransliteratedEnglish;
        }

        /// <summary>
        /// Copies the positional values onto the matching properties; every other property keeps
        /// its default. The flight level is stored as its decimal text, so 350 becomes "350".
        /// </summary>
        public LegacyFlightListItem(string strAcId, DateTime SchTimeDep, string strAdep, string strDest, string strAlt1, string strAlt2, string strDAlt, string strRoute, int flightlevel) : this()
        {
            AcftId = strAcId;
            // The parameter shadows the property, so this. is needed; going through the property
            // rather than the field makes STDGroup get computed.
            this.SchTimeDep = SchTimeDep;
            Adep = strAdep;
            Dest = strDest;
            Alt1 = strAlt1;
            Alt2 = strAlt2;
            DAlt = strDAlt;
            Route = strRoute;
            FL = flightlevel.ToString();
            gCalendar.CalendarType = System.Globalization.GregorianCalendarTypes.TransliteratedEnglish;
        }

        /// <summary>
        /// Joins Ident, Adep and Dest with "-", skipping any that are null. Example: Ident null,
        /// Adep "EKCH", Dest "ESSA" gives "EKCH-ESSA".
        /// </summary>
        private string GetFlightlogId()
        {
            string strID = "";
            try
            {
                if (Ident != null) strID += Ident;

                if (Adep != null)
                {
                    // A dash is added only when something is already present, so a null Ident
                    // gives no leading dash; an empty Adep still adds a dash, so "X1", "", "ESSA"
                    // gives "X1--ESSA".
                    if (strID != "") strID += "-";
                    strID += Adep;
                }

                if (Dest != null)
                {
                    if (strID != "") strID += "-";
                    strID += Dest;
                }

                return strID;
            }
            catch (Exception ex)
            {
                // Rethrows as a plain Exception whose message is the full text of the original, so
                // callers lose the original exception type.
                throw new Exception(ex.ToString());
            }
        }

        /// <summary>
        /// Sorts a departure time into a numbered display group relative to now (UTC). Same
        /// calendar week: groups 7 to 16, chosen by today's weekday (0 = Sunday) and the day
        /// offset. Up to three weeks either side: 4 to 6 before, 17 to 19 after. Otherwise the
        /// month and year decide: 1 for past, 21 for next month this year, 22 for later.
        /// </summary>
        private void SetSTDGroup(DateTime STD)
        {
            int intToday;
            int staWeek;
            int todayWeek;
            STDGroup = 0;
            // The current time is read again for each comparison below rather than once.
            intToday = DayOfWeek(System.DateTime.UtcNow);
            // Weeks run from Monday, while DayOfWeek counts Sunday as 0, so a Sunday is the last
            // day of its week; this is why the today-is-Sunday case only has zero or positive
            // offsets.
            todayWeek = weekNumber(System.DateTime.UtcNow);
            staWeek = weekNumber(STD);
            // Both week numbers come from weekNumber, so equal values mean the same
            // Monday-to-Sunday week.
            if (staWeek == todayWeek)
            {
                // intToday follows System.DayOfWeek numbering, 0 for Sunday up to 6 for Saturday,
                // and each case maps the signed weekday offset of STD from today to a group.
                switch (intToday)
                {
                    case 1:
                        {
                            // Example: today is Monday (1) and STD is a Thursday in the same week,
                            // so the offset is 4 - 1 = 3 and STDGroup becomes 13. An offset of -1
                            // here is the Sunday that ends this week.
                            switch (DayOfWeek(STD) - intToday)
                            {
                                case -1:
                                    STDGroup = 16;
                                    break;
                                case 0:
                                    STDGroup = 8;
                                    break;
                                case 1:
                                    STDGroup = 9;
                                    break;
                                case 2:
                                    STDGroup = 12;
                                    break;
                                case 3:
                                    STDGroup = 13;
                                    break;
                                case 4:
                                    STDGroup = 14;
                                    break;
                                case 5:
                                    STDGroup = 15;
                                    break;
                                case 6:
                                    STDGroup = 16;
                                    break;
                            }
                            break;
                        }
                    case 2:
                        {
                            switch (DayOfWeek(STD) - intToday)
                            {
                                case -2:
                                    STDGroup = 16;
                                    break;
                                case -1:
                                    STDGroup = 7;
                                    break;
                                case 0:
                                    STDGroup = 8;
                                    break;
                                case 1:
                                    STDGroup = 9;
                                    break;
                                case 2:
                                    STDGroup = 13;
                                    break;
                                case 3:
                                    STDGroup = 14;
                                    break;
                                case 4:
                                    STDGroup = 15;
                                    break;
                            }
                            break;
                        }
                    case 3:
                        {
                            switch (DayOfWeek(STD) - intToday)
                            {
                                case -3:
                                    STDGroup = 16;
                                    break;
                                case -2:
                                    STDGroup = 7;
                                    break;
                                case -1:
                                    STDGroup = 8;
                                    break;
                                case 0:
                                    STDGroup = 9;
                                    break;
                                case 1:
                                    STDGroup = 10;
                                    break;
                                case 2:
                                    STDGroup = 14;
                                    break;
                                case 3:
                                    STDGroup = 15;
                                    break;
                            }
                            break;
                        }
                    case 4:
                        {
                            switch (DayOfWeek(STD) - intToday)
                            {
                                case -4:
                                    STDGroup = 16;
                                    break;
                                case -3:
                                    STDGroup = 7;
                                    break;
                                case -2:
                                    STDGroup = 8;
                                    break;
                                case -1:
                                    STDGroup = 9;
                                    break;
                                case 0:
                                    STDGroup = 10;
                                    break;
                                case 1:
                                    STDGroup = 11;
                                    break;
                                case 2:
                                    STDGroup = 15;
                                    break;
                            }
                            break;
                        }
                    case 5:
                        {
                            switch (DayOfWeek(STD) - intToday)
                            {
                                case -5:
                                    STDGroup = 16;
                                    break;
                                case -4:
                                    STDGroup = 7;
                                    break;
                                case -3:
                                    STDGroup = 8;
                                    break;
                                case -2:
                                    STDGroup = 9;
                                    break;
                                case -1:
                                    STDGroup = 10;
                                    break;
                                case 0:
                                    STDGroup = 11;
                                    break;
                                case 1:
                                    STDGroup = 12;
                                    break;
                            }
                            break;
                        }
                    case 6:
                        {
                            // On a Saturday the offset -6 is the following Sunday, which still
                            // belongs to this week, and it gets group 13.
                            switch (DayOfWeek(STD) - intToday)
                            {
                                case -6:
                                    STDGroup = 13;
                                    break;
                                case -5:
                                    STDGroup = 7;
                                    break;
                                case -4:
                                    STDGroup = 8;
                                    break;
                                case -3:
                                    STDGroup = 9;
                                    break;
                                case -2:
                                    STDGroup = 10;
                                    break;
                                case -1:
                                    STDGroup = 11;
                                    break;
                                case 0:
                                    STDGroup = 12;
                                    break;
                            }
                            break;
                        }
                    case 0:
                        {
                            // Example: today is Sunday (0) and STD is the Monday of the same week,
                            // six days earlier; the offset is 1 - 0 = 1, giving 7.
                            switch (DayOfWeek(STD) - intToday)
                            {
                                case 1:
                                    STDGroup = 7;
                                    break;
                                case 2:
                                    STDGroup = 8;
                                    break;
                                case 3:
                                    STDGroup = 9;
                                    break;
                                case 4:
                                    STDGroup = 10;
                                    break;
                                case 5:
                                    STDGroup = 11;
                                    break;
                                case 6:
                                    STDGroup = 12;
                                    break;
                                case 0:
                                    STDGroup = 13;
                                    break;
                            }
                            break;
                        }
                }
            }
            else
            {
                // Week numbers run on across years, so the difference counts whole weeks also over
                // New Year; beyond three weeks it falls through to the month check.
                switch (staWeek - todayWeek)
                {
                    case -3:
                        STDGroup = 4;
                        break;
                    case -2:
                        STDGroup = 5;
                        break;
                    case -1:
                        STDGroup = 6;
                        break;
                    case 1:
                        STDGroup = 17;
                        break;
                    case 2:
                        STDGroup = 18;
                        break;
                    case 3:
                        STDGroup = 19;
                        break;
                }
                // Zero only when the week offset matched nothing, because STDGroup is reset to 0
                // above.
                if (STDGroup == 0)
                {
                    // Only month numbers are subtracted, so years matter only through the checks
                    // inside each case. Example: now in February and STD in January of the next
                    // year gives -1, and since STD lies ahead, STDGroup is 22.
                    switch (GetMonth(STD) - GetMonth(System.DateTime.UtcNow))
                    {
                        case -1:
                            //last month
                            if (STD < System.DateTime.UtcNow)
                                if (GetDaysInMonth(STD) > 31)
                                    STDGroup = 1;
                                else
                                    STDGroup = 2;
                            else
                                STDGroup = 22;
                            break;
                        case 1:
                            //next month
                            if (GetYear(STD) == GetYear(System.DateTime.UtcNow))
                                STDGroup = 21;
                            else if (GetYear(STD) < GetYear(System.DateTime.UtcNow))
                                STDGroup = 1;
                            else if (GetYear(STD) > GetYear(System.DateTime.UtcNow))
                                STDGroup = 22;
                            break;
                        default:
                            // An offset of 0 or below -1 is decided by whether STD is before now,
                            // for example same month four weeks ahead gives 22. An offset above 1
                            // gives 1 only when STD's year is earlier, otherwise 22.
                            if (GetMonth(STD) - GetMonth(System.DateTime.UtcNow) < 1)
                            {
                                if (STD < System.DateTime.UtcNow)
                                    STDGroup = 1;
                                else
                                    STDGroup = 22;
                            }
                            else if (GetMonth(STD) - GetMonth(System.DateTime.UtcNow) > 1)
                            {
                                //further in future
                                if (GetYear(STD) < GetYear(System.DateTime.UtcNow))
                                    STDGroup = 1;
                                else
                                    STDGroup = 22;
                            }
                            break;
                    }
                }
            }
        }



        /// <summary>
        /// Weeks since Monday 1 January 0001, so that week numbers run on across years.
        /// </summary>
        private int weekNumber(DateTime d)
        {
            int w;

            // Date drops the time of day, so any two moments of one day get the same number.
            // DateTime.MinValue gives 0, the Monday seven days later gives 1, and the Sunday in
            // between still gives 0.
            w = (d.Date - DateTime.MinValue).Days / 7;
            return w;
        }

        private int DayOfWeek(DateTime d)
        {
            // Casts System.DayOfWeek to int: Sunday 0 through Saturday 6.
            return (int)gCalendar.GetDayOfWeek(d);
        }

        private int GetMonth(DateTime d)
        {
            return gCalendar.GetMonth(d);
        }

        private int GetYear(DateTime d)
        {
            return gCalendar.GetYear(d);
        }

        private int GetDaysInMonth(DateTime d)
        {
            // Takes year and month from the DateTime itself and looks up their length in the
            // shared calendar.
            return gCalendar.GetDaysInMonth(d.Year, d.Month);
        }

        /// <summary>
        /// Adds passengers and crew and returns the sum as text, for example 150 + 6 gives "156";
        /// crew is not part of TotalPax.
        /// </summary>
        public string GetPersons()
        {
            try
            {
                int intPersons = TotalPax + TotalCrew;
                return intPersons.ToString();
            }
            catch (Exception ex)
            {
                throw new Exception(ex.ToString());
            }
        }

        /// <summary>
        /// Returns the same fixed string whatever the item holds.
        /// </summary>
        public string GetATCAddr()
        {
            try
            {
                string strAtcAddr = "EBBDZMFV";
                return strAtcAddr;
            }
            catch (Exception ex)
            {
                throw new Exception(ex.ToString());
            }
        }

        #region IEqualitycompare methods

        /// <summary>
        /// Belongs to IEqualityComparer and compares the two arguments, not this item. Example:
        /// "abc" and "ABC" are equal.
        /// </summary>
        public bool Equals(object x, object y)
        {
            try
            {
                // Compare throws when the arguments cannot be compared, for instance two objects
                // that do not implement IComparable; the catch rewraps that exception.
                if (myComparer.Compare(x, y) == 0) return true;
                return false;
            }
            catch (Exception ex)
            {
                throw new Exception(ex.ToString());
            }
        }

        public int GetHashCode(object obj)
        {
            // Lowercases the ToString text before hashing so that strings differing only in case,
            // which Equals treats as equal, hash the same.
            return obj.ToString().ToLower().GetHashCode();
        }

        #endregion

        /// <summary>
        /// Unlike UniqueId, this always includes both AcftId and Ident, so an empty Ident shows as
        /// two adjacent dashes.
        /// </summary>
        public override string ToString()
        {
            return AcftId + "-" + Ident + "-" + Adep + "-" + Dest + "-" + SchTimeDep.ToString("yyyyMMddHHmm");
        }
    }
}
