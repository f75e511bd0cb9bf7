/*
 * Hands a flight plan to a separate tray process through files in the temp communications folder
 * instead of calling a service. Each UploadToAmexsy overload writes the same ordered set of "@@KEY
 * value" lines into amexsy.txt through the shared writer field. After closing that file, it writes
 * action.win containing AMEXSYSEND and finally signal.win containing a single space, with a debug
 * log entry before and after. One overload reads the domain EFlightLog and its parent
 * specification; the other reads an EDTOFlightLog and builds its own flight id string. Both return
 * a freshly created AMEXSYUploadFlightResult.
 */
using SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses;
using SelnoTix.Domain.ASFlight.FlightLog;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using ASConfiguration;
using SelnoTix.Utility.ASErrorHandling;
using ASInterfaces.UserInterfaces;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.Length;
using System;
using System.IO;
using System.Linq;
using System.Text;

namespace SelnoTix.Controller.FlightDataController.AmexsyUpload
{
    public class AmexsyTrayUploader : IAmexsyUploader
    {
        private static ASLog m_logger = ASLogManager.Instance.GetLogger(typeof(AmexsyTrayUploader));

        /// <summary>
        /// Assigned by the using statement in each upload overload and disposed at the end of that
        /// block. The reference stays set afterwards, so WriteLine's null check only catches calls
        /// made before the first upload.
        /// </summary>
        private StreamWriter writer;

        private void WriteLine(String key, String value)
        {
            if (writer == null)
            {
                throw new InvalidOperationException();
            }
            writer.WriteLine("@@" + key + " " + value);
        }

        /// <summary>
        /// Accepts any non-null log; the address collection is not examined.
        /// </summary>
        public bool CanUpload(EFlightLog log, AFTNAddressesCollection addresses)
        {
            return log != null;
        }

        public AMEXSYUploadFlightResult UploadToAmexsy(EFlightLog log, AFTNAddressesCollection addresses, ASInterfaces.UserInterfaces.IUser currentUser)
        {
            AMEXSYUploadFlightResult result = new AMEXSYUploadFlightResult();

            if (!CanUpload(log, addresses))
                throw new InvalidOperationException("Can't upload given flightlog");

            EFlightLog elog = log;
            // The specification is taken from the log's parent; every field written below reads
            // from it or from the log itself.
            EFlightSpecification spec = log.Parrent as EFlightSpecification;

            // File paths are built by joining this folder with a backslash and a fixed file name,
            // so every upload reuses the same three files.
            String path = EApplication.GenericInstance.ApplicationSettings.TempCommunicationsFolder.Path;
            String amexsyFilename = "amexsy.txt";
            String actionFilename = "action.win";
            String signalFilename = "signal.win";
            String sendMsg = "AMEXSYSEND";

            m_logger.Debug("Starting tray upload for flight: " + spec.ExtendedMagicString);
            // StreamWriter(string) overwrites an existing amexsy.txt, so each upload replaces the
            // previous flight's data rather than appending to it.
            using (writer = new StreamWriter(path + "\\" + amexsyFilename))
            {
                // Hier word het latest filling inputted

                String flightLogId = (spec.FLTNumber + "-" + spec.DepartureAirport.Identifier + "-" + spec.DestinationAirport.Identifier);
                // This id always uses FLTNumber, unlike AmexsyDTOFlightUploader, which prefers the
                // callsign.
                WriteLine("FLIGHTLOGID", flightLogId);
                WriteLine("PPSNAME", spec.User.CurrentAccount.Name);
                // ATCSTD comes from the log's departure time, while ATCTIME below comes from the
                // specification's.
                String schTimeDep = (elog.DepartureTime).ToString("yyyyMMddHHmm");
                WriteLine("ATCSTD", schTimeDep);
                WriteLine("ATCNUM", spec.NumberOfAircrafts.ToString());
                WriteLine("ATCID", spec.FLTNumber);
                WriteLine("ATCRULE", spec.FlightRules.ShortName);
                WriteLine("ATCTYPE", spec.ATCTypeOfFlight.ShortDescription);
                WriteLine("ATCTOA", spec.Aircraft.Type.ICAOId);
                WriteLine("ATCWAKE", spec.Aircraft.ATCInfo.WakeTurbulenceCategory);
                WriteLine("ATCEQUI", spec.Aircraft.ATCInfo.Equipment);
                WriteLine("ATCSSR", spec.Aircraft.ATCInfo.SSR);
                WriteLine("ATCDEP", spec.DepartureAirport.Identifier);
                String tod = spec.DepartureTime.ToString("HHmm");
                WriteLine("ATCTIME", tod);
                WriteLine("ATCSPEED", spec.FlightRules.FormatSpeed(elog.ATCSpeed));
                // When the specification forces a filing unit and a level exists, the level is
                // converted with ConvertTo: to meters for unit M, to feet for any other unit. It
                // is then formatted with that unit. Otherwise, including when the level is null,
                // the one-argument FormatFlightLevel is used.
                if (spec.ForceFilingFlightLevelUnit && elog.ATCFlightLevel != null)
                {
                    if (spec.FilingFlightLevelUnit == FilingFlightLevelUnit.M)
                        elog.ATCFlightLevel.ConvertTo(new Meter());
                    else
                        elog.ATCFlightLevel.ConvertTo(new Feet());

                    WriteLine("ATCFL", spec.FlightRules.FormatFlightLevel(elog.ATCFlightLevel, spec.FilingFlightLevelUnit));
                }
                else
                    WriteLine("ATCFL", spec.FlightRules.FormatFlightLevel(elog.ATCFlightLevel));
                WriteLine("ATCDEST", spec.DestinationAirport.Identifier);
                // The elapsed time is the trip package's destination time as "hhmm", so 1 h 50 min
                // gives "0150".
                WriteLine("ATCEET", elog.TripPackage.TimePackage.DestinationTime.AsTimeSpan().ToString("hhmm"));
                // Each alternate key is always written, with an empty value when no alternate is
                // set, so the key set stays the same for every flight.
                if (spec.ALT1 != null)
                    WriteLine("ATCALT1", spec.ALT1.Identifier);
                else
                    WriteLine("ATCALT1", "");
                if (spec.ALT2 != null)
                    WriteLine("ATCALT2", spec.ALT2.Identifier);
                else
                    WriteLine("ATCALT2", "");
                WriteLine("ATCENDU", elog.ATCEndurance.AsTimeSpan().ToString("hhmm"));
                // Persons on board come from GetTotalSoulsOnboard rather than a stored count.
                WriteLine("ATCPERS", spec.GetTotalSoulsOnboard().ToString());
                WriteLine("ATCRADI", spec.Aircraft.ATCInfo.EmergencyRadio);
                WriteLine("ATCSURV", spec.Aircraft.ATCInfo.Survival);
                WriteLine("ATCJACK", spec.Aircraft.ATCInfo.Jackets);
                WriteLine("ATCDING", spec.Aircraft.ATCInfo.NumberOfDinggues);
                WriteLine("ACFTREGNUMBER", spec.Aircraft.TailNumber);
                // "C" marks covered dinghies; otherwise the key is written with an empty value.
                if (spec.Aircraft.ATCInfo.Cover)
                    WriteLine("ATCCOVER", "C");
                else
                    WriteLine("ATCCOVER", "");
                // Takes the first crew member of type CP from the aircraft state's structure. The
                // cast throws if Structure is not an EStructure, and First() throws
                // InvalidOperationException when no such crew exists. Either exception happens
                // while amexsy.txt is open and partly written, so the action and signal files are
                // not produced.
                var pic = ((SelnoTix.Domain.Aircraft.EStructure)spec.AircraftState.Structure).CrewCompartmentList.GetCrewByType(CrewType.CP).First().CrewMember;
                WriteLine("ATCCAP", spec.Aircraft.ATCInfo.Capacity);
                WriteLine("ATCCOLO", spec.Aircraft.ATCInfo.DinghyColor);
                WriteLine("ATCACCO", spec.Aircraft.ATCInfo.ColorAndMarkings);

                WriteLine("ATCREM", spec.ATCItem18.ToString());
                // The same crew member supplies ATCPIC here and the SMS number below.
                WriteLine("ATCPIC", pic.FullName);
                WriteLine("ROUTE", spec.FlightRules.FormatATCRoute(elog.CalculatedATCRoute));
                WriteLine("INFO", spec.FlightRules.FormatOtherInfo(elog));
                WriteLine("ATCADDR", addresses.ToString());
                WriteLine("SMS", pic.GSMNumber);
                WriteLine("AMEXSYRMK", "");
                // FLTID carries ExtendedMagicString, the same value shown in the start log
                // message.
                WriteLine("FLTID", spec.ExtendedMagicString);
            }

            // Send action file
            using (StreamWriter sw = new StreamWriter(path + "\\" + actionFilename))
            {
                // Written only after amexsy.txt has been closed, so the data file is complete on
                // disk before the action and signal files appear.
                sw.WriteLine(sendMsg);
            }

            // Send signal
            String signalPath = path + "\\" + signalFilename;
            using (StreamWriter sw = new StreamWriter(signalPath))
            {
                // The signal file is written last, after both the data and action files exist.
                sw.WriteLine(" ");
            }
            m_logger.Debug("Amexsy signal file send to tray at path: " + signalPath);

            // The result is the default-constructed instance created at the start; nothing above
            // sets its fields.
            return result;
        }

        /// <summary>
        /// Performs no CanUpload check, so a null log fails with NullReferenceException when
        /// FlightSpecification is read. Unlike the other overload, it reads speed, level, persons
        /// and pilot directly from the DTO without unit forcing or crew lookup.
        /// </summary>
        public AMEXSYUploadFlightResult UploadToAmexsy(EDTOFlightLog log, AFTNAddressesCollection addresses)
        {
            AMEXSYUploadFlightResult result = new AMEXSYUploadFlightResult();

            EDTOFlightSpecification spec = log.FlightSpecification;
            // Built once and used both in the start log message and as the FLTID value.
            String magicString = GetDTOFlightSpecMagicString(spec);
            IEATCTypeOfFlight typeOfFlight = FPLHelper.ToATCTypeOfFlight(spec.ATCData.ATCFlightType);

            String path = EApplication.GenericInstance.ApplicationSettings.TempCommunicationsFolder.Path;
            String amexsyFilename = "amexsy.txt";
            String actionFilename = "action.win";
            String signalFilename = "signal.win";
            String sendMsg = "AMEXSYSEND";

            m_logger.Debug("Starting tray upload for flight (DTO): " + magicString);
            using (writer = new StreamWriter(path + "\\" + amexsyFilename))
            {
                String flightLogId = (spec.FLTNumber + "-" + spec.DepartureAirport.Identifier + "-" + spec.DestinationAirport.Identifier);
                WriteLine("FLIGHTLOGID", flightLogId);
                // PPSNAME comes from the account's AccountName, not from a current-account object
                // as in the EFlightLog overload.
                WriteLine("PPSNAME", spec.User.Account.AccountName);
                String schTimeDep = spec.DepartureTime.ToString("yyyyMMddHHmm");
                WriteLine("ATCSTD", schTimeDep);
                WriteLine("ATCNUM", spec.ATCData.NumberOfAircrafts.ToString(System.Globalization.CultureInfo.InvariantCulture));
                WriteLine("ATCID", spec.FLTNumber);
                WriteLine("ATCRULE", FPLHelper.GetShortFlightRules(spec.ATCData.FlightRules));
                // A type of flight that FPLHelper cannot map is written as an empty value.
                WriteLine("ATCTYPE", (typeOfFlight != null) ? typeOfFlight.ShortDescription  : String.Empty);
                WriteLine("ATCTOA", spec.Aircraft.AircraftTypeSpecification.AircraftType.AircraftICAOId);
                WriteLine("ATCWAKE", FPLHelper.GetShortWakeTurbCat(spec.Aircraft.AircraftTypeSpecification.AircraftType.WakeTurbulenceCategory));
                WriteLine("ATCEQUI", spec.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.ToString());
                WriteLine("ATCSSR", spec.Aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ToString());
                WriteLine("ATCDEP", spec.DepartureAirport.Identifier);
                String tod = spec.DepartureTime.ToString("HHmm");
                WriteLine("ATCTIME", tod);
                WriteLine("ATCSPEED", spec.GetATCSpeed());
                WriteLine("ATCFL", (spec.GetATCFlightLevel()));
                WriteLine("ATCDEST", spec.DestinationAirport.Identifier);
                // Elapsed time here uses the log's ActualTime, where the EFlightLog overload uses
                // the trip package's destination time.
                WriteLine("ATCEET", log.FlightTimes.ActualTime.AsTimeSpan().ToString("hhmm"));
                WriteLine("ATCALT1", (spec.ALT1 != null) ? spec.ALT1.Identifier : "");
                WriteLine("ATCALT2", (spec.ALT2 != null) ? spec.ALT2.Identifier : "");
                WriteLine("ATCENDU", log.FlightTimes.ATCEndurance.AsTimeSpan().ToString("hhmm"));
                WriteLine("ATCPERS", spec.ATCData.ATCSupplementaryInfo.PersonsOnBoard);
                WriteLine("ATCRADI", spec.Aircraft.AircraftATCInfo.AircraftFrequencyAvailability.ToString());
                WriteLine("ATCSURV", spec.Aircraft.AircraftATCInfo.AircraftSurvivalEquipment.ToString());
                WriteLine("ATCJACK", spec.Aircraft.AircraftATCInfo.AircraftLifeJacketEquipment.ToString());
                WriteLine("ATCDING", spec.Aircraft.AircraftATCInfo.NumberOfDinghies.ToString(System.Globalization.CultureInfo.InvariantCulture));
                WriteLine("ACFTREGNUMBER", spec.Aircraft.AircraftTailNumber);
                WriteLine("ATCCOVER", (spec.Aircraft.AircraftATCInfo.DinghiesCovered ? "C" : ""));
                WriteLine("ATCCAP", spec.Aircraft.AircraftATCInfo.DinghiesCapacity.ToString(System.Globalization.CultureInfo.InvariantCulture));
                WriteLine("ATCCOLO", spec.Aircraft.AircraftATCInfo.DinghiesColor);

                WriteLine("ATCACCO", spec.Aircraft.AircraftATCInfo.AircraftColorAndMarkings);

                WriteLine("ATCREM", spec.ATCData.ATCSupplementaryInfo.Remarks);
                WriteLine("ATCPIC", spec.ATCData.ATCSupplementaryInfo.PilotInComand);
                WriteLine("ROUTE", spec.FlightRoute.ATCRoute);
                WriteLine("INFO", spec.ATCItem18Code);
                WriteLine("ATCADDR", addresses.ToString());
                // No crew lookup happens on this path, so SMS is always empty and ATCPIC comes
                // from the supplementary info text.
                WriteLine("SMS", "");
                WriteLine("AMEXSYRMK", "");

                WriteLine("FLTID", magicString);
            }

            // Send action file
            using (StreamWriter sw = new StreamWriter(path + "\\" + actionFilename))
            {
                sw.WriteLine(sendMsg);
            }

            // Send signal
            String signalPath = path + "\\" + signalFilename;
            using (StreamWriter sw = new StreamWriter(signalPath))
            {
                sw.WriteLine(" ");
            }
            m_logger.Debug("Amexsy signal file send to tray at path: " + signalPath);

            return result;
        }

        /// <summary>
        /// Joins account ICAO, flight number, departure identifier, destination identifier and
        /// departure time as yyyyMMddHHmm with hyphens. StringBuilder.Append with a null string
        /// appends nothing, so a null field leaves an empty segment between hyphens.
        /// </summary>
        private String GetDTOFlightSpecMagicString(EDTOFlightSpecification flightSpec) {
			StringBuilder builder = new StringBuilder();

            builder.Append(flightSpec.AccountICAO);
            builder.Append("-");
            builder.Append(flightSpec.FLTNumber);
            builder.Append("-");
            builder.Append(flightSpec.DepartureAirport.Identifier);
            builder.Append("-");
            builder.Append(flightSpec.DestinationAirport.Identifier);
            builder.Append("-");
            builder.Append(flightSpec.DepartureTime.ToString("yyyyMMddHHmm"));

			return builder.ToString();
		}

        public string GetAmexsyFilingType(IUser user, IEAircraft aircraft)
        {
            throw new NotSupportedException();
        }
    }
}
