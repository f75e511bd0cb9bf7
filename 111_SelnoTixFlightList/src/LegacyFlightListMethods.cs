/*
 * Converts between LegacyFlightListItem and two outside forms: FLT text built by
 * GetFLTFileContent, and flights fetched from the legacy scheduled-flight web service by
 * GetAllScheduledFlights. FLT text comes from the item's own FLT string, else from the file named
 * by Filename, else it is assembled as KEY;value lines from the item's properties. The overload
 * taking a Guid appends a UNIQUEID line to whichever of these was chosen. GetAllScheduledFlights
 * maps each service record onto a new item, logging and skipping records that fail to convert.
 * Other exceptions are rethrown as a new Exception carrying the original's text.
 */
using SelnoTix.Foundation.ASWebServices;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Legacy;
using ASUploadScheduleFlightsLegacy;
using SelnoTix.Legacy.Connectivity;
using SelnoTix.Foundation.ASWebServices.Interfaces;
using SelnoTix.Foundation.ASWebServices.LegacyScheduledFlightServiceReference;

namespace SelnoTix.FlightList
{
    /// <summary>
    /// Helper methods for the flightlist
    /// </summary>
    public class LegacyFlightListMethods
    {
        /// <summary>
        /// Builds the FLT file content followed by the unique id
        /// </summary>
        public static string GetFLTFileContent(LegacyFlightListItem FPL, Guid UniqueID)
        {
            StringBuilder sb = new StringBuilder();
            try
            {
                // Reuses the single-argument overload, so the three-way choice between FLT text,
                // file and built content applies here too.
                sb.Append(GetFLTFileContent(FPL));
                // Always the last line; Guid.ToString() without a format gives the hyphenated
                // 36-character form.
                sb.AppendFormat("UNIQUEID;{0}{1}", UniqueID.ToString(), Environment.NewLine);

            }
            catch (Exception ex)
            {
                throw new Exception(ex.ToString());
            }
            return sb.ToString();
        }

        public static string GetFLTFileContent(LegacyFlightListItem FPL)
        {
            StringBuilder sb = new StringBuilder();
            try
            {
                // The first non-empty source wins. With FLT text or an existing file, that text is
                // returned as it stands and no property of the item is added.
                if (!string.IsNullOrEmpty(FPL.FLT)) sb.Append(FPL.FLT);
                else if (FPL.Filename != "" && File.Exists(FPL.Filename))
                    sb.Append(File.ReadAllText(FPL.Filename));
                else
                {
                    // Assembled content starts with the header line, then one KEY;value pair per
                    // line in this order.
                    sb.AppendLine("PPSFLTVER");
                    sb.AppendFormat("FLT;{0}{1}", FPL.Ident, Environment.NewLine);
                    sb.AppendFormat("DEP;{0}{1}", FPL.Adep, Environment.NewLine);
                    sb.AppendFormat("DEST;{0}{1}", FPL.Dest, Environment.NewLine);
                    sb.AppendFormat("ACFT;{0}{1}", FPL.AcftId, Environment.NewLine);
                    // SchTimeDep is split into a 24-hour time (14:05 gives "1405") and a separate
                    // DOF date line; STA carries only the time of SchTimeArr.
                    sb.AppendFormat("STD;{0}{1}", FPL.SchTimeDep.ToString("HHmm"), Environment.NewLine);
                    sb.AppendFormat("DOF;{0}{1}", FPL.SchTimeDep.ToString("yyyyMMdd"), Environment.NewLine);
                    sb.AppendFormat("STA;{0}{1}", FPL.SchTimeArr.ToString("HHmm"), Environment.NewLine);
                    sb.AppendFormat("ATC;{0}{1}", FPL.Route, Environment.NewLine);

                    // FL and FLA1 default to "0" and so are written unless set to null or empty.
                    if (!string.IsNullOrEmpty(FPL.FL)) sb.AppendFormat("FL;{0}{1}", FPL.FL, Environment.NewLine);
                    if (!string.IsNullOrEmpty(FPL.Alt1)) sb.AppendFormat("ALT;{0}{1}", FPL.Alt1, Environment.NewLine);
                    if (!string.IsNullOrEmpty(FPL.Alt2)) sb.AppendFormat("ALT2;{0}{1}", FPL.Alt2, Environment.NewLine);
                    if (!string.IsNullOrEmpty(FPL.DAlt)) sb.AppendFormat("TOALT;{0}{1}", FPL.DAlt, Environment.NewLine);
                    if (!string.IsNullOrEmpty(FPL.FLA1)) sb.AppendFormat("FLA1;{0}{1}", FPL.FLA1, Environment.NewLine);
                    // When TotalPax is positive a PAX line appears here and another follows with
                    // the count computed below.
                    if (FPL.TotalPax > 0) sb.AppendFormat("PAX;{0}{1}", FPL.TotalPax, Environment.NewLine);
                    sb.AppendFormat("PAXM;{0}{1}", FPL.PaxMale, Environment.NewLine);
                    sb.AppendFormat("PAXF;{0}{1}", FPL.PaxFemale, Environment.NewLine);
                    sb.AppendFormat("PAXC;{0}{1}", FPL.PaxChildren, Environment.NewLine);
                    sb.AppendFormat("PAXI;{0}{1}", FPL.PaxInFant, Environment.NewLine);

                    // Example: 60 male, 50 female, 10 children and 2 infants give 122. If PaxAdult
                    // is 100, it replaces the male and female counts and the result is 100 + 10 +
                    // 2 = 112.
                    int j = FPL.PaxMale + FPL.PaxFemale + FPL.PaxChildren + FPL.PaxInFant;
                    if (FPL.PaxAdult > 0) j = FPL.PaxAdult + FPL.PaxChildren + FPL.PaxInFant;
                    sb.AppendFormat("PAX;{0}{1}", j, Environment.NewLine);
                    string loadType = "1";
                    if (!string.IsNullOrEmpty(FPL.LoadType)) loadType = FPL.LoadType;

                    sb.AppendFormat("LOADTYPE;{0}{1}", loadType, Environment.NewLine);
                    // Load type "1" writes TotalLuggage as CARGO; any other type writes CARGODISTR
                    // from TotalLuggage, or from ZeroFuelMass when there is no positive luggage.
                    if (loadType.Equals("1"))
                    {
                        //Cargo

                        if (FPL.TotalLuggage > 0) sb.AppendFormat("CARGO;{0}{1}", FPL.TotalLuggage, Environment.NewLine);
                    }
                    else
                    {
                        //distributed
                        if (FPL.TotalLuggage > 0) sb.AppendFormat("CARGODISTR;{0}{1}", FPL.TotalLuggage, Environment.NewLine);
                        else if (FPL.ZeroFuelMass > 0) sb.AppendFormat("CARGODISTR;{0}{1}", FPL.ZeroFuelMass, Environment.NewLine);
                    }
                    // Written independently of the cargo lines, so for a non-"1" load type without
                    // luggage the same mass appears in both CARGODISTR and ZEROFUELMASS.
                    if (FPL.ZeroFuelMass > 0) sb.AppendFormat("ZEROFUELMASS;{0}{1}", FPL.ZeroFuelMass, Environment.NewLine);
                    if (!string.IsNullOrEmpty(FPL.Captain)) sb.AppendFormat("CMD;{0}{1}", FPL.Captain, Environment.NewLine);
                    if (!string.IsNullOrEmpty(FPL.COP)) sb.AppendFormat("COP;{0}{1}", FPL.COP, Environment.NewLine);
                    if (!string.IsNullOrEmpty(FPL.CA1)) sb.AppendFormat("CA1;{0}{1}", FPL.CA1, Environment.NewLine);
                    if (!string.IsNullOrEmpty(FPL.CA2)) sb.AppendFormat("CA2;{0}{1}", FPL.CA2, Environment.NewLine);
                    if (!string.IsNullOrEmpty(FPL.CA3)) sb.AppendFormat("CA3;{0}{1}", FPL.CA3, Environment.NewLine);
                    if (!string.IsNullOrEmpty(FPL.CA4)) sb.AppendFormat("CA4;{0}{1}", FPL.CA4, Environment.NewLine);
                    if (!string.IsNullOrEmpty(FPL.CA5)) sb.AppendFormat("CA5;{0}{1}", FPL.CA5, Environment.NewLine);
                    if (!string.IsNullOrEmpty(FPL.ACM)) sb.AppendFormat("ACM;{0}{1}", FPL.ACM, Environment.NewLine);
                    if (!string.IsNullOrEmpty(FPL.ACM2)) sb.AppendFormat("ACM2;{0}{1}", FPL.ACM2, Environment.NewLine);
                    if (!string.IsNullOrEmpty(FPL.AUTOMAN)) sb.AppendFormat("AUTOMAN;{0}{1}", FPL.AUTOMAN, Environment.NewLine);
                    if (!string.IsNullOrEmpty(FPL.RouteName)) sb.AppendFormat("ROUTEID;{0}{1}", FPL.RouteName, Environment.NewLine);
                    if (!string.IsNullOrEmpty(FPL.ATCCallsign)) sb.AppendFormat("ATCID;{0}{1}", FPL.ATCCallsign, Environment.NewLine);
                    if (!string.IsNullOrEmpty(FPL.SchGuidId)) sb.AppendFormat("SCHGUID;{0}{1}", FPL.SchGuidId, Environment.NewLine);
                    // The text of an int is never empty, so this line is always written, as 0 when
                    // no schedule id was set.
                    if (!string.IsNullOrEmpty(FPL.ScheduleFlightID.ToString())) sb.AppendFormat("SCHEDULEFLIGHTID;{0}{1}", FPL.ScheduleFlightID, Environment.NewLine);
                    if (!string.IsNullOrEmpty(FPL.ExternalFlightId)) sb.AppendFormat("EXTERNALFLIGHTID;{0}{1}", FPL.ExternalFlightId, Environment.NewLine);
                    if (!string.IsNullOrEmpty(FPL.TypeOfFlight)) sb.AppendFormat("ATCTYPEOFFLIGHT;{0}{1}", FPL.TypeOfFlight, Environment.NewLine);
                    // The block and its end marker are written only when the list has at least one
                    // entry; null rows inside it are skipped.
                    if (FPL.PassThroughDataList != null && FPL.PassThroughDataList.Any())
                    {
                        sb.AppendLine("STARTPASSTHROUGHDATA;");
                        foreach (string row in FPL.PassThroughDataList)
                        {
                            if (row != null)
                            {
                                // Only the first two ';'-separated fields are kept: "KEY;VAL;X"
                                // becomes "KEY;VAL". A row without ';' makes temp[1] throw, and
                                // the outer catch rethrows it as a new Exception.
                                string[] temp = row.Split(";".ToCharArray());
                                sb.AppendFormat("{0};{1}{2}", temp[0], temp[1], Environment.NewLine);
                            }
                        }
                        sb.AppendLine("ENDPASSTHROUGHDATA;");
                    }
                }
            }
            catch (Exception ex)
            {
                throw new Exception(ex.ToString());
            }
            return sb.ToString();
        }


        /// <summary>
        /// Fetch a list of all uploaded flights for the current account
        /// </summary>
        public static List<LegacyFlightListItem> GetAllScheduledFlights(ASInterfaces.UserInterfaces.IUser User)
        {
            // Stays empty and is returned as is when Network.IsConnected is false.
            List<LegacyFlightListItem> lstResult = new List<LegacyFlightListItem>();
            LegacyFlightListItem clsFPL;
            ILegacyScheduledFlightService legacySFService;
            clsUploadFlight[] flights = null;
            // Reused for each record's flight level and reset to 0 when FL is empty.
            int j = 0;

            try
            {
                if (Network.IsConnected)
                {
                    // The using block disposes the service as soon as the flights are read, before
                    // any conversion starts.
                    using (legacySFService = WebServiceFactoryFacade.GetLegacyScheduledFlightService())
                    {
                        // Only flights uploaded under the current account's name are requested.
                        flights = legacySFService.GetUploadedFlights(User.CurrentAccount.Name).ToArray();
                    }

                    if (flights != null)
                    {
                        foreach (clsUploadFlight UpLoadFlight in flights)
                        {
                            try
                            {
                                // A non-numeric FL makes Convert.ToInt32 throw; the per-record
                                // catch then logs it and leaves that flight out.
                                if (UpLoadFlight.FL.Length > 0) j = Convert.ToInt32(UpLoadFlight.FL);
                                else j = 0;

                                // DAlt and Route are passed empty, and the constructor computes
                                // STDGroup from the STD value.
                                clsFPL = new LegacyFlightListItem(
                                    UpLoadFlight.ACFT,
                                    UpLoadFlight.STD,
                                    UpLoadFlight.DEP,
                                    UpLoadFlight.DEST,
                                    UpLoadFlight.ALT1,
                                    UpLoadFlight.ALT2,
                                    "",
                                    "",
                                    j);

                                // As an OLE Automation date, a value under 1000 days lies at the
                                // very start of that epoch, so STA is treated as a bare time of
                                // day and joined to the departure's date.
                                if (UpLoadFlight.STA.ToOADate() < 1000)
                                {
                                    clsFPL.SchTimeArr = new DateTime(UpLoadFlight.STD.Year,
                                        UpLoadFlight.STD.Month,
                                        UpLoadFlight.STD.Day,
                                        UpLoadFlight.STA.Hour,
                                        UpLoadFlight.STA.Minute,
                                        UpLoadFlight.STA.Second);
                                    // Moves an arrival that would precede departure to the next
                                    // day, e.g. STD 22:30 with STA 01:15 becomes 01:15 on the
                                    // following day.
                                    if (clsFPL.SchTimeArr < clsFPL.SchTimeDep) clsFPL.SchTimeArr = clsFPL.SchTimeArr.AddDays(1);
                                }
                                else
                                    clsFPL.SchTimeArr = UpLoadFlight.STA;
                                clsFPL.ACM = UpLoadFlight.ACM;
                                clsFPL.ACM2 = UpLoadFlight.ACM2;
                                clsFPL.Alt1 = UpLoadFlight.ALT1;
                                clsFPL.Alt2 = UpLoadFlight.ALT2;
                                clsFPL.CA1 = UpLoadFlight.CA1;
                                clsFPL.CA2 = UpLoadFlight.CA2;
                                clsFPL.CA3 = UpLoadFlight.CA3;
                                clsFPL.CA4 = UpLoadFlight.CA4;
                                clsFPL.CA5 = UpLoadFlight.CA5;
                                clsFPL.CMD = UpLoadFlight.CMD;
                                clsFPL.COP = UpLoadFlight.COP;
                                clsFPL.Ident = UpLoadFlight.FLT;
                                clsFPL.CommercialFlightNumber = "";
                                // Infants are not counted in TotalPax.
                                clsFPL.TotalPax = UpLoadFlight.MALE +
                                    UpLoadFlight.FEMALE +
                                    UpLoadFlight.CHILD;
                                // When the gender counts are all zero, the plain PAX figure
                                // becomes both PaxAdult and TotalPax, e.g. PAX 80 gives 80 for
                                // each; GetFLTFileContent then counts from PaxAdult.
                                if (clsFPL.TotalPax == 0)
                                {
                                    clsFPL.PaxAdult = UpLoadFlight.PAX;
                                    clsFPL.TotalPax = clsFPL.PaxAdult;
                                }
                                clsFPL.PaxMale = UpLoadFlight.MALE;
                                clsFPL.PaxFemale = UpLoadFlight.FEMALE;
                                clsFPL.PaxChildren = UpLoadFlight.CHILD;
                                clsFPL.PaxInFant = UpLoadFlight.INFANT;

                                clsFPL.AUTOMAN = UpLoadFlight.AUTOMAN;
                                clsFPL.ScheduleFlightID = UpLoadFlight.ID;
                                clsFPL.TotalLuggage = UpLoadFlight.CARGO;
                                clsFPL.ATCCallsign = UpLoadFlight.ATCCallsign;
                                clsFPL.CustomerMeta = UpLoadFlight.CustomerMeta;
                                clsFPL.RouteKey = UpLoadFlight.CBRouteKey;
                                clsFPL.CBLogDownloadedBy = UpLoadFlight.CBLogDownloadedBy;
                                // Invariant culture keeps the stored text the same whatever the
                                // machine's regional settings.
                                clsFPL.CBLogDownloadedTime = UpLoadFlight.CBLogDownloadedTime.ToString(System.Globalization.CultureInfo.InvariantCulture);
                                clsFPL.CBFlightlogID = UpLoadFlight.FlightlogID;
                                clsFPL.SchGuidId = UpLoadFlight.UniqueID;

                                lstResult.Add(clsFPL);
                            }
                            catch (Exception ex)
                            {
                                // Logs a warning and goes on with the next record, so one bad
                                // record does not empty the result.
                                ASLogManager.Instance.GetLogger(typeof(LegacyFlightListMethods)).Warning("Error converting flight", ex);
                            }
                        }
                    }
                }
                // Holds only the records that converted, in service order.
                return lstResult;
            }
            catch (Exception ex)
            {
                throw new Exception(ex.ToString());
            }
        }
    }
}
