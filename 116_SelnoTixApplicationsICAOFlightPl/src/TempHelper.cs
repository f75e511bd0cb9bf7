/*
 * Builds a new flight log from an optional flight specification and optional flight times by
 * copying them, field by field, into freshly created objects. Where the input is blank it fills in
 * defaults: a fixed speed prefix, a flight level formatted from the numeric level, and the
 * callsign "TEST". PBN capability flags are not copied from the aircraft equipment but parsed from
 * the first ATC "other item" field whose key contains "PBN", using the private code parser. Enum
 * values are carried across by member name. Flat capability objects are copied with a reflection
 * helper that matches properties by name.
 */
using SelnoTix.Domain.ServiceInterfaces.Entity;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;


namespace SelnoTix.Applications.ICAOFlightPlanningLite
{
    /// <summary>
    /// Static mapping helpers used inside this assembly; the class holds no state, so every call
    /// works only on its arguments.
    /// </summary>
    internal static class TempHelper
    {
        /// <summary>
        /// Either argument may be null; the returned log still gets non-null FlightSpecification
        /// and FlightTimes objects, left at their defaults for a missing input. Nested parts are
        /// only created when the matching input part is non-null. An ArgumentException from the PBN
        /// parser is not caught here and propagates to the caller.
        /// </summary>
        internal static EDTOFlightLog CreateEDTOFlightLog(
            SelnoTix.Domain.ServiceInterfaces.Entity.EDTOFlightSpecification inputFlightSpecification,
            SelnoTix.Domain.ServiceInterfaces.Entity.EDTOFlightTimes inputFlightTimes)
        {
            // All three containers are created up front and attached at the end, whether or not
            // the inputs supply anything to put in them.
            EDTOFlightLog edtoFlightLog = new SelnoTix.Domain.ServiceInterfaces.Entity.EDTOFlightLog();

            EDTOFlightSpecification edtoFlightSpecification = new SelnoTix.Domain.ServiceInterfaces.Entity.EDTOFlightSpecification();

            EDTOFlightTimes edtoFlightTimes = new SelnoTix.Domain.ServiceInterfaces.Entity.EDTOFlightTimes();

            //Flight specification
            if (inputFlightSpecification != null)
            {
                // Scalar values are assigned directly. Everything nested below is rebuilt in new
                // objects rather than assigned, so the two graphs share only leaf values.
                edtoFlightSpecification.Flightlevel = inputFlightSpecification.Flightlevel;
                edtoFlightSpecification.DepartureTime = inputFlightSpecification.DepartureTime;
                edtoFlightSpecification.ATCItem18Code = inputFlightSpecification.ATCItem18Code;

                //Route
                edtoFlightSpecification.FlightRoute = new EDTORoute();

                // Speed prefix used when the specification yields no ATC speed, so the route
                // string always starts with a speed part.
                const string secondary = "N0000";

                // GetATCSpeed is called twice, once for the test and once for the value; a null,
                // empty or whitespace result selects the fallback.
                string atcSpeed = !string.IsNullOrWhiteSpace(inputFlightSpecification.GetATCSpeed())
                    ? inputFlightSpecification.GetATCSpeed()
                    : secondary;
                // Fallback formats the numeric level with D3, which zero-pads an integer to three
                // digits: 350 gives "F350" and 80 gives "F080".
                string atcFl = !string.IsNullOrWhiteSpace(inputFlightSpecification.GetATCFlightLevel())
                    ? inputFlightSpecification.GetATCFlightLevel()
                    : $"F{inputFlightSpecification.Flightlevel:D3}";

                // A missing route object yields an empty route, leaving only the speed and level
                // in the result.
                string route = inputFlightSpecification.FlightRoute != null
                    ? inputFlightSpecification.FlightRoute.ATCRoute
                    : "";
                // Speed and level are joined without a separator, then a space, then the route:
                // "N0450", "F350" and "DCT ABC" give "N0450F350 DCT ABC". With an empty route the
                // trailing space is removed by Trim, giving "N0450F350".
                edtoFlightSpecification.FlightRoute.ATCRoute = $"{atcSpeed}{atcFl} {route}".Trim();

                //Atc Callsign
                edtoFlightSpecification.ATCCallsign =
                    !string.IsNullOrWhiteSpace(inputFlightSpecification.ATCCallsign)
                    ? inputFlightSpecification.ATCCallsign
                    : "TEST";

                //Departure airport
                if (inputFlightSpecification.DepartureAirport != null)
                {
                    // Only the airport Identifier is carried over, stored as ICAOCode; no other
                    // airport data is copied.
                    edtoFlightSpecification.DepartureAirport = new EDTOAirport
                    {
                        ICAOCode = inputFlightSpecification.DepartureAirport.Identifier
                    };
                }

                //Destination airport
                if (inputFlightSpecification.DestinationAirport != null)
                {
                    // Same rule as departure: the destination airport contributes only its
                    // Identifier.
                    edtoFlightSpecification.DestinationAirport = new EDTOAirport
                    {
                        ICAOCode = inputFlightSpecification.DestinationAirport.Identifier
                    };
                }

                //User
                if (inputFlightSpecification.User != null)
                {
                    // Only the user name is copied; the account is added below only when present.
                    edtoFlightSpecification.User = new EDTOUser()
                    {
                        UserName = inputFlightSpecification.User.UserName
                    };

                    if (inputFlightSpecification.User.Account != null)
                    {
                        // AccountICAO is set in the initializer and AccountName right after; both
                        // come from the same input account.
                        edtoFlightSpecification.User.Account = new EDTOAccount()
                        {
                            AccountICAO = inputFlightSpecification.User.Account.AccountICAO,
                        };
                        edtoFlightSpecification.User.Account.AccountName = inputFlightSpecification.User.Account.AccountName;
                    }
                }

                //ATCData
                if (inputFlightSpecification.ATCData != null)
                {
                    // The ATC data is rebuilt before the aircraft block runs, because the PBN
                    // lookup further down reads this output copy, not the input. Moving this block
                    // after the aircraft section would leave PBN capabilities unset.
                    edtoFlightSpecification.ATCData = new EDTOFlightATCData();
                    edtoFlightSpecification.ATCData.NumberOfAircrafts = inputFlightSpecification.ATCData.NumberOfAircrafts;

                    // Enum values are moved by name through ToString and TryParse; when the name
                    // has no match in the target enum, FlightRules keeps its default value.
                    if (Enum.TryParse<SelnoTix.Domain.ServiceInterfaces.Entity.EDTOATCFlightRules>(
                        inputFlightSpecification.ATCData.FlightRules.ToString(), out var resultFlightRules))
                    {
                        edtoFlightSpecification.ATCData.FlightRules = resultFlightRules;
                    }

                    // Same name-based conversion as FlightRules; a failed parse leaves
                    // ATCFlightType at its default.
                    if (Enum.TryParse<SelnoTix.Domain.ServiceInterfaces.Entity.EDTOATCFlightType>(
                        inputFlightSpecification.ATCData.ATCFlightType.ToString(), out var resultATCFlightType))
                    {
                        edtoFlightSpecification.ATCData.ATCFlightType = resultATCFlightType;
                    }

                    // The null-conditional guard covers both a missing list container and a
                    // missing inner list; either case leaves the output list unset.
                    if (inputFlightSpecification.ATCData.ATCOtherItemFieldList?.ATCOtherItemFields != null)
                    {
                        // Count is read once, and the loop below indexes the input list by that
                        // count.
                        int length = inputFlightSpecification.ATCData.ATCOtherItemFieldList.ATCOtherItemFields.Count;
                        edtoFlightSpecification.ATCData.ATCOtherItemFieldList = new EDTOATCOtherItemFieldList();
                        // The list is pre-filled with length null entries so the loop can assign
                        // by index; an empty List would have Count 0, and assigning to index 0
                        // would throw ArgumentOutOfRangeException.
                        edtoFlightSpecification.ATCData.ATCOtherItemFieldList.ATCOtherItemFields = new EDTOATCOtherItemField[length].ToList();

                        for (int i = 0; i < length; i++)
                        {
                            // Each entry is copied into a new field object holding only Key and
                            // Text, preserving the input order.
                            SelnoTix.Domain.ServiceInterfaces.Entity.EDTOATCOtherItemField field = inputFlightSpecification.ATCData.ATCOtherItemFieldList.ATCOtherItemFields[i];
                            EDTOATCOtherItemField resultField = new EDTOATCOtherItemField
                            {
                                Key = field.Key,
                                Text = field.Text
                            };

                            edtoFlightSpecification.ATCData.ATCOtherItemFieldList.ATCOtherItemFields[i] = resultField;
                        }
                    }
                }

                //Aircraft
                if (inputFlightSpecification.Aircraft != null)
                {
                    // The aircraft object is created whenever aircraft input exists, even if it
                    // has no ATC info or type specification.
                    edtoFlightSpecification.Aircraft = new EDTOAircraft();
                    edtoFlightSpecification.Aircraft.AircraftTailNumber = inputFlightSpecification.Aircraft.AircraftTailNumber;

                    //Aircraft ATC Information
                    if (inputFlightSpecification.Aircraft.AircraftATCInfo != null)
                    {
                        // Built in a local variable and attached to the aircraft only after every
                        // nested equipment block below has run.
                        EDTOAircraftATCInfo edtoAircraftATCInfo = new SelnoTix.Domain.ServiceInterfaces.Entity.EDTOAircraftATCInfo();

                        edtoAircraftATCInfo.AircraftColorAndMarkings = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftColorAndMarkings;
                        edtoAircraftATCInfo.DinghiesCapacity = inputFlightSpecification.Aircraft.AircraftATCInfo.DinghiesCapacity;
                        edtoAircraftATCInfo.DinghiesColor = inputFlightSpecification.Aircraft.AircraftATCInfo.DinghiesColor;
                        edtoAircraftATCInfo.DinghiesCovered = inputFlightSpecification.Aircraft.AircraftATCInfo.DinghiesCovered;
                        edtoAircraftATCInfo.NumberOfDinghies = inputFlightSpecification.Aircraft.AircraftATCInfo.NumberOfDinghies;
                        edtoAircraftATCInfo.Remarks = inputFlightSpecification.Aircraft.AircraftATCInfo.Remarks;

                        // Frequency availability is copied only when present; otherwise the
                        // property on the new info object is left unset.
                        if (inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftFrequencyAvailability != null)
                        {
                            edtoAircraftATCInfo.AircraftFrequencyAvailability = new EDTOAircraftFrequencyAvaliability();
                            edtoAircraftATCInfo.AircraftFrequencyAvailability.ELT = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftFrequencyAvailability.ELT;
                            edtoAircraftATCInfo.AircraftFrequencyAvailability.UHF = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftFrequencyAvailability.UHF;
                            edtoAircraftATCInfo.AircraftFrequencyAvailability.VHF = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftFrequencyAvailability.VHF;
                        }

                        // Life-jacket equipment follows the same rule: a new object with four
                        // copied values, or nothing.
                        if (inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftLifeJacketEquipment != null)
                        {
                            edtoAircraftATCInfo.AircraftLifeJacketEquipment = new EDTOAircraftLifeJacketEquipment();
                            edtoAircraftATCInfo.AircraftLifeJacketEquipment.Fluorescent = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftLifeJacketEquipment.Fluorescent;
                            edtoAircraftATCInfo.AircraftLifeJacketEquipment.Lights = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftLifeJacketEquipment.Lights;
                            edtoAircraftATCInfo.AircraftLifeJacketEquipment.UHF = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftLifeJacketEquipment.UHF;
                            edtoAircraftATCInfo.AircraftLifeJacketEquipment.VHF = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftLifeJacketEquipment.VHF;
                        }

                        // Survival equipment is copied the same way: five values into a new
                        // object, or nothing.
                        if (inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftSurvivalEquipment != null)
                        {
                            edtoAircraftATCInfo.AircraftSurvivalEquipment = new EDTOAircraftSurvivalEquipment();
                            edtoAircraftATCInfo.AircraftSurvivalEquipment.Desert = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftSurvivalEquipment.Desert;
                            edtoAircraftATCInfo.AircraftSurvivalEquipment.Jungle = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftSurvivalEquipment.Jungle;
                            edtoAircraftATCInfo.AircraftSurvivalEquipment.Maritime = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftSurvivalEquipment.Maritime;
                            edtoAircraftATCInfo.AircraftSurvivalEquipment.Other = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftSurvivalEquipment.Other;
                            edtoAircraftATCInfo.AircraftSurvivalEquipment.Polar = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftSurvivalEquipment.Polar;
                        }

                        // AircraftEquipment is created whenever input equipment exists, even if
                        // none of the PBN, SSR or radio parts below end up being filled.
                        if (inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment != null)
                        {
                            edtoAircraftATCInfo.AircraftEquipment = new EDTOAircraftEquipment();

                            //PBN
                            var pbnEQ = from e in edtoFlightSpecification.ATCData?.ATCOtherItemFieldList?.ATCOtherItemFields ?? new List<EDTOATCOtherItemField>()
                                        where e.Key.Contains("PBN")
                                        select e;

                            if (pbnEQ != null && pbnEQ.Count() > 0)
                            {
                                // Only the first field whose key contains "PBN" is used; any later
                                // matches are ignored.
                                EDTOATCOtherItemField pbnEQField = pbnEQ.FirstOrDefault();

                                if (pbnEQField != null)
                                {
                                    // The parser sets flags on the new object and returns that
                                    // same instance. Odd-length text or an unknown code makes it
                                    // throw, which aborts the whole log creation.
                                    var pbnCapabilities = SetPBNCapabilitiesViaByText(new EDTOPerformanceBasedNavigationCapabilities(), pbnEQField.Text);

                                    EDTOPerformanceBasedNavigationCapabilities resultCapabilities = new EDTOPerformanceBasedNavigationCapabilities();
                                    // The parsed flags are copied by property name onto a second
                                    // new instance, and that second instance is the one stored.
                                    LinearMapByReflection(pbnCapabilities, resultCapabilities);


                                    edtoAircraftATCInfo.AircraftEquipment.PerformanceBasedNavigation = resultCapabilities;
                                }
                            }

                            //SSR
                            if (inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment != null)
                            {
                                EDTOSSREquipment edtoSSREquipment = new SelnoTix.Domain.ServiceInterfaces.Entity.EDTOSSREquipment();
                                edtoSSREquipment.ModeA = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeA;
                                edtoSSREquipment.ModeAC = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeAC;
                                edtoSSREquipment.NoEquipment = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.NoEquipment;

                                if (inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ADSCapabilities != null)
                                {
                                    // Reflection copy: every public property of the source's
                                    // declared type must have a settable property of the same name
                                    // on the target, or the call throws.
                                    edtoSSREquipment.ADSCapabilities = new SelnoTix.Domain.ServiceInterfaces.Entity.EDTOADSCapabilities();
                                    LinearMapByReflection(
                                        inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ADSCapabilities,
                                        edtoSSREquipment.ADSCapabilities);
                                }

                                if (inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS != null)
                                {
                                    // Mode S capabilities use the same reflection copy as ADS,
                                    // with the same same-name property requirement.
                                    edtoSSREquipment.ModeS = new EDTOModeSCapabilities();

                                    LinearMapByReflection(
                                        inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS,
                                        edtoSSREquipment.ModeS);
                                }

                                // Attached only after ADS and Mode S are filled, so the stored SSR
                                // object is already complete.
                                edtoAircraftATCInfo.AircraftEquipment.SurveillanceEquipment = edtoSSREquipment;
                            }

                            //Radio/Nav
                            if (inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment != null)
                            {
                                // Radio and navigation equipment gets a new object. ACARS is
                                // copied field by field, CPDLC and RTF by reflection, and the
                                // remaining values are assigned directly.
                                EDTORadioAndNavigationEquipment edtoReadioNavEquipment = new SelnoTix.Domain.ServiceInterfaces.Entity.EDTORadioAndNavigationEquipment();

                                if (inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.ACARSEquipment != null)
                                {
                                    // Only the three ACARS values DFIS, FMCWPRACARS and PDC are
                                    // copied.
                                    edtoReadioNavEquipment.ACARSEquipment = new EDTOACARSEquipment();
                                    edtoReadioNavEquipment.ACARSEquipment.DFIS = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.ACARSEquipment.DFIS;
                                    edtoReadioNavEquipment.ACARSEquipment.FMCWPRACARS = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.ACARSEquipment.FMCWPRACARS;
                                    edtoReadioNavEquipment.ACARSEquipment.PDC = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.ACARSEquipment.PDC;
                                }

                                if (inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.CPDLCEquipment != null)
                                {
                                    // CPDLC capabilities are copied by reflection, so the target
                                    // type must expose each source property name.
                                    edtoReadioNavEquipment.CPDLCEquipment = new EDTOCPDLCEquipment();

                                    LinearMapByReflection(
                                        inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.CPDLCEquipment,
                                        edtoReadioNavEquipment.CPDLCEquipment);
                                }

                                if (inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.RTFEquipment != null)
                                {
                                    // RTF equipment is copied the same way as CPDLC.
                                    edtoReadioNavEquipment.RTFEquipment = new EDTORTFEquipment();

                                    LinearMapByReflection(
                                        inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.RTFEquipment,
                                        edtoReadioNavEquipment.RTFEquipment);
                                }

                                // Flat values copied one to one. PBN here is the radio equipment's
                                // own value and is separate from the parsed
                                // PerformanceBasedNavigation capabilities above.
                                edtoReadioNavEquipment.ADF = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.ADF;
                                edtoReadioNavEquipment.DME = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.DME;
                                edtoReadioNavEquipment.GBASLandingSystem = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.GBASLandingSystem;
                                edtoReadioNavEquipment.GNSS = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.GNSS;
                                edtoReadioNavEquipment.HFRTF = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.HFRTF;
                                edtoReadioNavEquipment.ILS = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.ILS;
                                edtoReadioNavEquipment.INS = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.INS;
                                edtoReadioNavEquipment.LORAN = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.LORAN;
                                edtoReadioNavEquipment.LPV = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.LPV;
                                edtoReadioNavEquipment.MLS = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.MLS;
                                edtoReadioNavEquipment.MNPS = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.MNPS;
                                edtoReadioNavEquipment.NoEquipment = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.NoEquipment;
                                edtoReadioNavEquipment.Other = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.Other;
                                edtoReadioNavEquipment.PBN = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.PBN;
                                edtoReadioNavEquipment.RVSM = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.RVSM;
                                edtoReadioNavEquipment.StandardEquipment = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.StandardEquipment;
                                edtoReadioNavEquipment.TACAN = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.TACAN;
                                edtoReadioNavEquipment.UHF = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.UHF;
                                edtoReadioNavEquipment.VHF = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.VHF;
                                edtoReadioNavEquipment.VHF833Spacing = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.VHF833Spacing;
                                edtoReadioNavEquipment.VOR = inputFlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.VOR;

                                // Attached to the equipment only after all its parts are filled.
                                edtoAircraftATCInfo.AircraftEquipment.RadioAndNavEquipment = edtoReadioNavEquipment;
                            }
                        }

                        //End AircraftATCInfo
                        edtoFlightSpecification.Aircraft.AircraftATCInfo = edtoAircraftATCInfo;
                    }

                    //Aircraft type specification
                    if (inputFlightSpecification.Aircraft.AircraftTypeSpecification != null &&
                        inputFlightSpecification.Aircraft.AircraftTypeSpecification.AircraftType != null)
                    {
                        // The type specification is rebuilt only when both it and its AircraftType
                        // are non-null; only the ICAO id, type name and wake category are carried
                        // over.
                        var inputAircraftType = inputFlightSpecification.Aircraft.AircraftTypeSpecification.AircraftType;
                        edtoFlightSpecification.Aircraft.AircraftTypeSpecification = new EDTOAircraftTypeSpecification();
                        edtoFlightSpecification.Aircraft.AircraftTypeSpecification.AircraftType = new EDTOAircraftType();
                        edtoFlightSpecification.Aircraft.AircraftTypeSpecification.AircraftType.AircraftICAOId = inputAircraftType.AircraftICAOId;
                        edtoFlightSpecification.Aircraft.AircraftTypeSpecification.AircraftType.AircraftTypeName = inputAircraftType.AircraftTypeName;

                        // Wake turbulence category is converted by enum member name; with no
                        // matching name the target keeps its default.
                        if (Enum.TryParse<SelnoTix.Domain.ServiceInterfaces.Entity.EDTOAircraftWakeTurbulenceCategory>(
                            inputAircraftType.WakeTurbulenceCategory.ToString(), out var resultwakeTurbulenceCategory))
                        {
                            edtoFlightSpecification.Aircraft.AircraftTypeSpecification.AircraftType.WakeTurbulenceCategory = resultwakeTurbulenceCategory;
                        }
                    }
                }
            }

            //Flight times
            if (inputFlightTimes != null)
            {
                // Each time keeps its numeric Value. Its Unit is converted by enum name and falls
                // back to Minutes when the name is not found in TimeUnit.
                if (inputFlightTimes.ActualTime != null)
                {
                    edtoFlightTimes.ActualTime = new EDTOTime() { Value = inputFlightTimes.ActualTime.Value };
                    edtoFlightTimes.ActualTime.Unit = (Enum.TryParse<SelnoTix.Domain.ServiceInterfaces.Entity.TimeUnit>(
                        inputFlightTimes.ActualTime.Unit.ToString(),
                        out var resultUnit)) ? (SelnoTix.Domain.ServiceInterfaces.Entity.TimeUnit)resultUnit : TimeUnit.Minutes;
                }

                // ATC endurance uses the same conversion, with the same Minutes fallback for an
                // unmatched unit name.
                if (inputFlightTimes.ATCEndurance != null)
                {
                    edtoFlightTimes.ATCEndurance = new EDTOTime() { Value = inputFlightTimes.ATCEndurance.Value };
                    edtoFlightTimes.ATCEndurance.Unit = (Enum.TryParse<SelnoTix.Domain.ServiceInterfaces.Entity.TimeUnit>(
                        inputFlightTimes.ATCEndurance.Unit.ToString(),
                        out var resultUnit)) ? (SelnoTix.Domain.ServiceInterfaces.Entity.TimeUnit)resultUnit : TimeUnit.Minutes;
                }
            }

            // Assigned even when the inputs were null, so callers always receive non-null
            // specification and times objects.
            edtoFlightLog.FlightSpecification = edtoFlightSpecification;
            edtoFlightLog.FlightTimes = edtoFlightTimes;

            return edtoFlightLog;
        }

        /// <summary>
        /// Reads text made of two-character codes and sets one capability flag per code on the
        /// given object, which it also returns. For example, "A1B2D1" sets RNAV10, RNAV5GNSS and
        /// RNAV1All. Empty text passes validation, yields no chunks and sets nothing. A repeated
        /// code just sets the same flag again.
        /// </summary>
        private static EDTOPerformanceBasedNavigationCapabilities SetPBNCapabilitiesViaByText(
            EDTOPerformanceBasedNavigationCapabilities pbnCapabilities,
            string text)
        {
            // Only the length is checked here, so "A1 B2" (five characters) is rejected, while an
            // even-length string with bad codes fails later in the switch. A null string throws
            // NullReferenceException when its Length is read.
            if (!ValidatePerformanceString(text))
            {
                throw new ArgumentException("String not in valid format");
            }

            // Chunks are taken from the start in order, so "B1C2" becomes "B1" and "C2"; there are
            // no separators between codes.
            List<string> split = Split(text, 2).ToList();
            foreach (string str in split)
            {
                // Matching is exact and case-sensitive, so "a1" falls to the default branch. Flags
                // set by earlier chunks stay set on the object when a later chunk throws.
                switch (str)
                {
                    case "A1":
                        pbnCapabilities.RNAV10 = true;
                        break;
                    case "B1":
                        pbnCapabilities.RNAV5All = true;
                        break;
                    case "B2":
                        pbnCapabilities.RNAV5GNSS = true;
                        break;
                    case "B3":
                        pbnCapabilities.RNAV5DME = true;
                        break;
                    case "B4":
                        pbnCapabilities.RNAV5VORDME = true;
                        break;
                    case "B5":
                        pbnCapabilities.RNAV5INSOrIRS = true;
                        break;
                    case "B6":
                        pbnCapabilities.RNAV5LoranC = true;
                        break;
                    case "C1":
                        pbnCapabilities.RNAV2All = true;
                        break;
                    case "C2":
                        pbnCapabilities.RNAV2GNSS = true;
                        break;
                    case "C3":
                        pbnCapabilities.RNAV2DMEDME = true;
                        break;
                    case "C4":
                        pbnCapabilities.RNAV2DMEDMEIRU = true;
                        break;
                    case "D1":
                        pbnCapabilities.RNAV1All = true;
                        break;
                    case "D2":
                        pbnCapabilities.RNAV1GNSS = true;
                        break;
                    case "D3":
                        pbnCapabilities.RNAV1DMEDME = true;
                        break;
                    case "D4":
                        pbnCapabilities.RNAV1DMEDMEIRU = true;
                        break;
                    case "L1":
                        pbnCapabilities.RNP4 = true;
                        break;
                    case "O1":
                        pbnCapabilities.RNP1All = true;
                        break;
                    case "O2":
                        pbnCapabilities.RNP1GNSS = true;
                        break;
                    case "O3":
                        pbnCapabilities.RNP1DME = true;
                        break;
                    case "O4":
                        pbnCapabilities.RNP1DMEIRU = true;
                        break;
                    case "S1":
                        pbnCapabilities.RNPApproach = true;
                        break;
                    case "S2":
                        pbnCapabilities.RNPApproachBAROVNAV = true;
                        break;
                    case "T1":
                        pbnCapabilities.RNPARApproachWithRF = true;
                        break;
                    case "T2":
                        pbnCapabilities.RNPARApproachWithoutRF = true;
                        break;
                    // Any code not listed above aborts parsing with its two characters in the
                    // message, for example "Unknown equipment code: X9".
                    default:
                        throw new ArgumentException("Unknown equipment code: " + str);
                }
            }

            return pbnCapabilities;
        }

        /// <summary>
        /// True only for an even number of characters; the characters themselves are not checked.
        /// </summary>
        static bool ValidatePerformanceString(string str)
        {
            // "A1B2" has length 4, so 4 % 2 == 0 passes; "A1B" fails.
            return str.Length % 2 == 0;
        }

        /// <summary>
        /// Returns str.Length / chunkSize chunks using integer division, so a trailing partial
        /// chunk is dropped: "A1B" with size 2 gives only "A1". The sequence is lazy and is
        /// produced when enumerated.
        /// </summary>
        static IEnumerable<String> Split(string str, int chunkSize)
        {
            return Enumerable.Range(0, str.Length / chunkSize)
                .Select(i => str.Substring(i * chunkSize, chunkSize));
        }
        /// <summary>
        /// WARNING! Assing any property that is not included! 
        /// Safe only for flat property 
        /// </summary>
        static void LinearMapByReflection<T1, T2>(T1 from, T2 to)
        {
            // Enumerates the public properties of T1, the compile-time type argument, not the
            // runtime type of from. Values are assigned as read, so reference-typed values end up
            // shared between the two objects.
            foreach (PropertyInfo p in typeof(T1).GetProperties())
            {
                // Despite its name, t1Type holds the target type T2, where each property is looked
                // up by name.
                Type t1Type = typeof(T2);
                // A source property that has no getter or needs an index would make this read
                // throw.
                object val = p.GetValue(from);
                // GetProperty returns null when T2 has no property with this name, and the
                // SetValue call then throws NullReferenceException; a read-only target property or
                // an incompatible value type also throws.
                t1Type.GetProperty(p.Name).SetValue(to, val);
            }
        }
    }
}
