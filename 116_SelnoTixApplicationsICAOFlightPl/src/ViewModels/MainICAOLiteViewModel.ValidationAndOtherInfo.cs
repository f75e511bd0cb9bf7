/*
 * Decides whether the current flight plan is complete enough to copy as a short ATC plan or to
 * validate, and starts validation on a background worker. It also copies properties between
 * objects by reflection and converts between the single-letter ICAO enums and the DTO enums. The
 * rest keeps the Item 18 other-information entries (DOF, DEP, DEST, ALTN, TYP and others) in step
 * with the flight's own fields in both directions. These methods share m_FlightSpec,
 * m_FlightTimes, AllOtherInfoItems, OtherInfoCode and DepartureDate. An edit made on one side is
 * written back to the other and then announced through RaisePropertyChanged or a single alert.
 */
using SelnoTix.Applications.ICAOFlightPlanningLite.Enums;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.Airport.Validation;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.UIInfrastructure.ViewModels;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Windows.Controls;
using Telerik.Windows.Controls;
using ASOtherInfoSelector = SelnoTix.UIUtilities.ASOtherInfoSelector;

namespace SelnoTix.Applications.ICAOFlightPlanningLite.ViewModels
{
    public partial class MainICAOLiteViewModel : ASMainViewModelBase, IDisposable
    {
        #region Private Methods

            /// <summary>
            /// Returns true only when every object in the guard exists and ten values are present:
            /// callsign, aircraft ICAO type, departure and destination identifiers, ATC route,
            /// speed, level, actual time, endurance and persons on board. It differs from
            /// CanValidateFlight only in also requiring persons on board.
            /// </summary>
            private bool CanCopyShortATC () {
                // Every object dereferenced below must be non-null; if any one is null the method
                // returns false instead of throwing. TrueAirSpeed and the four equipment objects
                // are only tested for existence here, not for content.
                if (m_FlightLog != null && 
                    m_FlightSpec != null &&
                    m_FlightTimes != null &&
                    m_FlightSpec.Aircraft != null &&
                    m_FlightSpec.Aircraft.AircraftATCInfo != null && 
                    m_FlightSpec.Aircraft.AircraftTypeSpecification != null &&
                    m_FlightSpec.Aircraft.AircraftTypeSpecification.AircraftType != null &&
                    m_FlightSpec.FlightRoute != null && 
                    m_FlightSpec.ATCData != null && 
                    m_FlightSpec.ATCData.ATCSupplementaryInfo != null && 
                    m_FlightSpec.Aircraft.TrueAirSpeed != null &&
                    m_FlightSpec.Aircraft.AircraftATCInfo.AircraftEquipment != null &&
                    m_FlightSpec.Aircraft.AircraftATCInfo.AircraftFrequencyAvailability != null &&
                    m_FlightSpec.Aircraft.AircraftATCInfo.AircraftLifeJacketEquipment != null &&
                    m_FlightSpec.Aircraft.AircraftATCInfo.AircraftSurvivalEquipment != null) {
                    var isCallsign = !String.IsNullOrWhiteSpace(m_FlightSpec.ATCCallsign);
                    var isAircraftType = !String.IsNullOrWhiteSpace(m_FlightSpec.Aircraft.AircraftTypeSpecification.AircraftType.AircraftICAOId);
                    var isDeptAirport = m_FlightSpec.DepartureAirport != null && !String.IsNullOrWhiteSpace(m_FlightSpec.DepartureAirport.Identifier);
                    var isDestAirport = m_FlightSpec.DestinationAirport != null && !String.IsNullOrWhiteSpace(m_FlightSpec.DestinationAirport.Identifier);
                    // GetATCSpeed and GetATCFlightLevel return strings, so a speed or level that
                    // cannot be formatted counts as missing when the result is blank.
                    var isSpeed = !String.IsNullOrWhiteSpace(m_FlightSpec.GetATCSpeed());
                    var isLevel = !String.IsNullOrWhiteSpace(m_FlightSpec.GetATCFlightLevel());
                    var isRoute = !String.IsNullOrWhiteSpace(m_FlightSpec.FlightRoute.ATCRoute);
                    var isActualTime = m_FlightTimes.ActualTime != null;
                    var isEndurance = m_FlightTimes.ATCEndurance != null;
                    var isPOB = !String.IsNullOrWhiteSpace(m_FlightSpec.ATCData.ATCSupplementaryInfo.PersonsOnBoard);

                    // All ten flags must hold. For example, a plan complete in every field except
                    // persons on board fails here but still passes CanValidateFlight.
                    return isCallsign && isAircraftType && isDeptAirport && isDestAirport && isRoute && isSpeed && isLevel && isActualTime &&
                        isEndurance && isPOB;
                }
                return false;
            }

            /// <summary>
            /// Uses the same null guard and the same checks as CanCopyShortATC, minus the
            /// persons-on-board test. Because the two methods do not share code, editing only one
            /// of them makes the two checks differ.
            /// </summary>
            private bool CanValidateFlight()
            {
                if (m_FlightLog != null &&
                    m_FlightSpec != null &&
                    m_FlightTimes != null &&
                    m_FlightSpec.Aircraft != null &&
                    m_FlightSpec.Aircraft.AircraftATCInfo != null &&
                    m_FlightSpec.Aircraft.AircraftTypeSpecification != null &&
                    m_FlightSpec.Aircraft.AircraftTypeSpecification.AircraftType != null &&
                    m_FlightSpec.FlightRoute != null &&
                    m_FlightSpec.ATCData != null &&
                    m_FlightSpec.ATCData.ATCSupplementaryInfo != null &&
                    m_FlightSpec.Aircraft.TrueAirSpeed != null &&
                    m_FlightSpec.Aircraft.AircraftATCInfo.AircraftEquipment != null &&
                    m_FlightSpec.Aircraft.AircraftATCInfo.AircraftFrequencyAvailability != null &&
                    m_FlightSpec.Aircraft.AircraftATCInfo.AircraftLifeJacketEquipment != null &&
                    m_FlightSpec.Aircraft.AircraftATCInfo.AircraftSurvivalEquipment != null)
                {
                    var isCallsign = !String.IsNullOrWhiteSpace(m_FlightSpec.ATCCallsign);
                    var isAircraftType = !String.IsNullOrWhiteSpace(m_FlightSpec.Aircraft.AircraftTypeSpecification.AircraftType.AircraftICAOId);
                    var isDeptAirport = m_FlightSpec.DepartureAirport != null && !String.IsNullOrWhiteSpace(m_FlightSpec.DepartureAirport.Identifier);
                    var isDestAirport = m_FlightSpec.DestinationAirport != null && !String.IsNullOrWhiteSpace(m_FlightSpec.DestinationAirport.Identifier);
                    var isSpeed = !String.IsNullOrWhiteSpace(m_FlightSpec.GetATCSpeed());
                    var isLevel = !String.IsNullOrWhiteSpace(m_FlightSpec.GetATCFlightLevel());
                    var isRoute = !String.IsNullOrWhiteSpace(m_FlightSpec.FlightRoute.ATCRoute);
                    var isActualTime = m_FlightTimes.ActualTime != null;
                    var isEndurance = m_FlightTimes.ATCEndurance != null;

                    // Nine flags must all be true; any blank identifier, route, speed or level, or
                    // a missing actual time or endurance, gives false.
                    return isCallsign && isAircraftType && isDeptAirport && isDestAirport && isRoute && isSpeed && isLevel && isActualTime &&
                        isEndurance;
                }
                return false;
            }

            private void ValidateFlight()
            {
                // The validation work runs in whatever handlers are attached to
                // m_BackgroundWorker. BackgroundWorker.RunWorkerAsync throws
                // InvalidOperationException if the worker is still busy from an earlier call.
                m_BackgroundWorker.RunWorkerAsync();
            }     

            /// <summary>
            /// Maps two class parameter properties using linear mapping evaluation. Only the common property values
            /// will get mapped. Non-common properties will left unmapped.
            /// </summary>
            /// <typeparam name="T1">From class type</typeparam>
            /// <typeparam name="T2">To class type</typeparam>
            /// <param name="from">From class object instance</param>
            /// <param name="to">To class object instance</param>
            private void LinearMapByReflection<T1, T2>(T1 from, T2 to)
            {
                // Matching uses the compile-time types T1 and T2, not the runtime types of the
                // objects. Only public properties are read, and a target property is found by the
                // same name alone. Types are not compared, so SetValue throws if the value does
                // not fit the target property or that property has no setter.
                PropertyInfo[] PropertyCollection = typeof(T1).GetProperties();
                foreach (var propertyInfo in PropertyCollection)
                {
                    Type objOut = typeof(T2);
                    object Value = propertyInfo.GetValue(from, null);
                    // The null-conditional skips source properties that have no namesake on T2.
                    // Reference-type values are assigned as they are, so both objects then point
                    // to the same instances.
                    objOut.GetProperty(propertyInfo.Name)?.SetValue(to, Value, null);
                }
            }

            /// <summary>
            /// Same mapping as the overload above, but a null argument is first replaced with a new
            /// instance and handed back through ref. For example, passing a null target leaves the
            /// caller's variable holding a freshly created T2 with the shared property values
            /// copied in.
            /// </summary>
            private void LinearMapByReflection<T1, T2>(ref T1 from, ref T2 to) where T1 : class, new() where T2 : class, new()
            {
                from = from == null ? new T1() : from;
                to = to == null ? new T2() : to;
                PropertyInfo[] PropertyCollection = typeof(T1).GetProperties();
                foreach (var propertyInfo in PropertyCollection)
                {
                    Type objOut = typeof(T2);
                    object Value = propertyInfo.GetValue(from, null);
                    objOut.GetProperty(propertyInfo.Name)?.SetValue(to, Value, null);
                }
            }

            /// <summary>
            /// H, L and M map to Heavy, Light and Medium. Every other value maps to Super.
            /// </summary>
            private EDTOAircraftWakeTurbulenceCategory ToDTOAircraftWakeTurbulenceCategory(WakeTurbulenceCategory wtc)
            {
                switch (wtc)
                {
                    case WakeTurbulenceCategory.H:
                        return EDTOAircraftWakeTurbulenceCategory.Heavy;
                    case WakeTurbulenceCategory.L:
                        return EDTOAircraftWakeTurbulenceCategory.Light;
                    case WakeTurbulenceCategory.M:
                        return EDTOAircraftWakeTurbulenceCategory.Medium;
                    default:
                        return EDTOAircraftWakeTurbulenceCategory.Super;
                }
            }

            /// <summary>
            /// Super and any unlisted value map to M. A round trip is therefore lossy: Super
            /// becomes M here and then Medium on the way back through
            /// ToDTOAircraftWakeTurbulenceCategory.
            /// </summary>
            private WakeTurbulenceCategory ToICAOWakeTurbulenceCategory(EDTOAircraftWakeTurbulenceCategory wtc)
            {
                switch (wtc)
                {
                    case EDTOAircraftWakeTurbulenceCategory.Heavy:
                        return WakeTurbulenceCategory.H;
                    case EDTOAircraftWakeTurbulenceCategory.Light:
                        return WakeTurbulenceCategory.L;
                    case EDTOAircraftWakeTurbulenceCategory.Medium:
                        return WakeTurbulenceCategory.M;
                    default:
                        return WakeTurbulenceCategory.M;
                }
            }

            /// <summary>
            /// I, V, Y and Z map one-to-one to their DTO rules. Any other value falls back to IFR.
            /// </summary>
            private EDTOATCFlightRules ToDTOFlightRules(FlightRule fr)
            {
                switch (fr)
                {
                    case FlightRule.I:
                        return EDTOATCFlightRules.IFR;
                    case FlightRule.V:
                        return EDTOATCFlightRules.VFR;
                    case FlightRule.Y:
                        return EDTOATCFlightRules.Y;
                    case FlightRule.Z:
                        return EDTOATCFlightRules.Z;
                    default:
                        return EDTOATCFlightRules.IFR;
                }
            }

            /// <summary>
            /// The inverse of ToDTOFlightRules. An unlisted DTO value falls back to I, matching the
            /// IFR fallback there.
            /// </summary>
            private FlightRule ToICAOFlightRules(EDTOATCFlightRules fr)
            {
                switch (fr)
                {
                    case EDTOATCFlightRules.IFR:
                        return FlightRule.I;
                    case EDTOATCFlightRules.VFR:
                        return FlightRule.V;
                    case EDTOATCFlightRules.Y:
                        return FlightRule.Y;
                    case EDTOATCFlightRules.Z:
                        return FlightRule.Z;
                    default:
                        return FlightRule.I;
                }
            }


            /// <summary>
            /// X maps to INVALID rather than being rejected. Any value outside the five cases
            /// becomes GENERAL_AVIATION.
            /// </summary>
            private EDTOATCFlightType ToDTOFlightType(TypeOfFlight flightType)
            {
                switch (flightType)
                {
                    case TypeOfFlight.G:
                        return EDTOATCFlightType.GENERAL_AVIATION;
                    case TypeOfFlight.M:
                        return EDTOATCFlightType.Military;
                    case TypeOfFlight.N:
                        return EDTOATCFlightType.NON_SCHEDULED;
                    case TypeOfFlight.S:
                        return EDTOATCFlightType.Scheduled;
                    case TypeOfFlight.X:
                        return EDTOATCFlightType.INVALID;
                    default:
                        return EDTOATCFlightType.GENERAL_AVIATION;
                }
            }

            /// <summary>
            /// The inverse of ToDTOFlightType. Unlisted values fall back to G, so the two fallbacks
            /// agree.
            /// </summary>
            private TypeOfFlight ToICAOTypeOfFlight(EDTOATCFlightType flightType)
            {
                switch (flightType)
                {
                    case EDTOATCFlightType.GENERAL_AVIATION:
                        return TypeOfFlight.G;
                    case EDTOATCFlightType.Military:
                        return TypeOfFlight.M;
                    case EDTOATCFlightType.NON_SCHEDULED:
                        return TypeOfFlight.N;
                    case EDTOATCFlightType.INVALID:
                        return TypeOfFlight.X;
                    case EDTOATCFlightType.Scheduled:
                        return TypeOfFlight.S;
                    default:
                        return TypeOfFlight.G;
                }
            }

            /// <summary>
            /// Copies the DepartureDate value to Item18 DOF/ field.
            /// </summary>
            private void DepartureDateToOtherInfo()
            {
                // SingleOrDefault returns null when there is no DOF item, and then nothing
                // changes. It throws if more than one item carries the DOF indicator.
                var dof = AllOtherInfoItems.SingleOrDefault(e => e.ItemIndicator == Item18Fields.DOF.ToString());
                string oldDofString = string.Empty;
                if (dof != null)
                {
                    // The item's text is taken before ItemValue changes, so that the old text can
                    // be found in OtherInfoCode and swapped for the new one.
                    oldDofString = dof.ToString();
                    dof.IsSelected = true;
                    // Written as a two-digit year, month and day with no separators, the same
                    // six-digit form that OtherInfoToDepartureDate parses back.
                    dof.ItemValue = DepartureDate.ToString("yyMMdd");
                    // If DOF was not ticked or OtherInfoCode does not contain the old DOF text,
                    // the new DOF entry is appended to it instead.
                    OtherInfoCode = !string.IsNullOrWhiteSpace(OtherInfoCode) ? (oldDofString != string.Empty && OtherInfoCode.Contains(oldDofString) ? OtherInfoCode.Replace(oldDofString, dof.ToString()) : OtherInfoCode + " " + dof.ToString()) : dof.ToString();
                }
            }

            /// <summary>
            /// Asks the user for a free-text airport name and stores it in the matching other-info
            /// item. RadWindow.Prompt returns at once, and all the work happens later in the Closed
            /// callback.
            /// </summary>
            private void PromptForUserDefinedAirports(string airportFieldName)
            {
                // A null field name becomes empty. The name is upper-cased so that it matches item
                // indicators in the Contains test.
                airportFieldName = airportFieldName != null ? airportFieldName.ToUpperInvariant() : string.Empty;
                RadWindow.Prompt(new DialogParameters
                {
                    Content = String.Format("Enter name of the userdefined airport ({0})", airportFieldName),
                    Header = "Userdefined Airport",
                    Closed = (o, w) =>
                    {
                        // A null PromptResult leaves the items and OtherInfoCode untouched.
                        if (w.PromptResult != null)
                        {
                            string airportName = w.PromptResult.ToUpperInvariant();
                            // Single throws unless exactly one indicator contains the field name.
                            // An empty name is contained in every indicator, so it only works when
                            // there is a single item.
                            ASOtherInfoSelector.ASOtherInfoItem item = AllOtherInfoItems.Single(e => e.ItemIndicator.Contains(airportFieldName));
                            item.IsSelected = true;
                            // Captured before ItemValue is replaced, so the old entry can be
                            // located in OtherInfoCode.
                            string oldDestAirportCode = item.ToString();
                            item.ItemValue = airportName;
                            // The notifications flag is cleared for the duration of the
                            // SetOtherInfoCode calls and restored to its earlier value afterwards.
                            var tempIsEnabled = isAutoValNotificationsChecked;
                            isAutoValNotificationsChecked = false;
                            
                            if (!string.IsNullOrWhiteSpace(OtherInfoCode))
                            {
                                // If the old entry text is present, it is replaced in place and
                                // the rest of the user's text is kept.
                                if (OtherInfoCode.Contains(oldDestAirportCode))
                                {
                                    SetOtherInfoCode(OtherInfoCode.Replace(oldDestAirportCode, item.ToString()), false);
                                }
                                else
                                {
                                    // Otherwise the whole code is rebuilt from every selected item
                                    // in ItemOrder, joined by single spaces through each item's
                                    // ToString. Any text that matches no selected item is dropped.
                                    SetOtherInfoCode(string.Join(" ", AllOtherInfoItems.Where(e => e.IsSelected).OrderBy(e => e.ItemOrder).ToList()), false);
                                }
                            }
                            else
                            {
                                // With an empty code, the new item alone becomes the entire
                                // other-info text.
                                SetOtherInfoCode(item.ToString(), false);
                            }
                            isAutoValNotificationsChecked = tempIsEnabled;
                        }
                    }
                });
            }

            /// <summary>
            /// Runs only when auto-validation is on and other info is in use. For each selected
            /// Item 18 entry it pushes the consequence onto the flight fields and collects a
            /// message for each change, then shows them together in one alert. Passing false for
            /// autoZZZZAirportsEnabled leaves departure, destination and alternates untouched.
            /// </summary>
            private void EnforceOtherInfoChanges(bool autoZZZZAirportsEnabled = true)
            {
                if (IsAutoValidationChecked && !IsNoOtherInfoSelected)
                {
                    // This query is deferred and is enumerated once by the foreach below.
                    IEnumerable<ASOtherInfoSelector.ASOtherInfoItem> otherInfoItems = AllOtherInfoItems.Where(e => e.IsSelected);
                    var isAutoSelectedEquips = false;
                    var autoSelectedEquipmentsCodes = new List<string>();
                    var messageBoxMessageList = new List<string>();
                    foreach (ASOtherInfoSelector.ASOtherInfoItem item in otherInfoItems)
                    {
                        // Enum.Parse is case-sensitive and throws ArgumentException for an
                        // indicator that is not an Item18Fields member name.
                        Item18Fields itemIndicator = (Item18Fields)Enum.Parse(typeof(Item18Fields), item.ItemIndicator);
                        switch (itemIndicator)
                        {
                            case Item18Fields.EET:
                            case Item18Fields.PBN:
                                // EET and PBN both add equipment codes. OtherInfoToEquipmentsA may
                                // set isAutoSelectedEquips through the ref argument.
                                autoSelectedEquipmentsCodes.AddRange(OtherInfoToEquipmentsA(item, itemIndicator, ref isAutoSelectedEquips));
                                break;
                            case Item18Fields.DOF:
                                // The message is added only when the DOF date differs from the
                                // current departure day. The departure time is rebuilt whenever
                                // the value parses.
                                if (OtherInfoToDepartureDate(item))
                                {
                                    messageBoxMessageList.Add(NotificationStrings.NOTIFICATIONS_DEP_DATE_CHANGED_STRING + DepartureDate.ToShortDateString());
                                }
                                break;
                            case Item18Fields.DEP:
                                // A message is added only if departure is not already ZZZZ (the
                                // ICAO placeholder for an unlisted aerodrome), but the airport is
                                // replaced in either case. The backing field is written directly
                                // and the change is announced explicitly.
                                if (autoZZZZAirportsEnabled)
                                {
                                    if (m_SelectedDepAirport == null || m_SelectedDepAirport.Airport.Identifier != "ZZZZ")
                                    {
                                        messageBoxMessageList.Add(NotificationStrings.NOTIFICATIONS_DEP_ZZZZ_STRING);
                                    }
                                    this.m_SelectedDepAirport = SingleAirportToDisplayItem(AssociatedUser, m_otherDepAirport);
                                    this.m_FlightSpec.DepartureAirport = m_otherDepAirport.ToDTOAirport();
                                    RaisePropertyChanged(() => SelectedDepAirport);
                                }
                                break;
                            case Item18Fields.DEST:
                                if (autoZZZZAirportsEnabled)
                                {
                                    // Same rule as DEP, applied to the destination and
                                    // m_otherDestAirport.
                                    if (SelectedDestAirport == null || SelectedDestAirport.Airport.Identifier != "ZZZZ")
                                    {                              
                                        messageBoxMessageList.Add(NotificationStrings.NOTIFICATIONS_DEST_ZZZZ_STRING);
                                    }
                                    this.m_SelectedDestAirport = SingleAirportToDisplayItem(AssociatedUser, m_otherDestAirport);
                                    this.m_FlightSpec.DestinationAirport = m_otherDestAirport.ToDTOAirport();
                                    RaisePropertyChanged(() => SelectedDestAirport);
                                }
                                break;
                            case Item18Fields.TYP:
                                // TYP forces the aircraft type to ZZZZ. A message is added only
                                // when the type actually changes.
                                if (AircraftType != "ZZZZ")
                                {
                                    AircraftType = "ZZZZ";
                                    messageBoxMessageList.Add(NotificationStrings.NOTIFICATIONS_AIRCRAFT_TYPE_ZZZZ_STRING);
                                }
                                break;
                            case Item18Fields.ALTN:
                                if (autoZZZZAirportsEnabled)
                                {
                                    // With no first alternate, the ALTN1 message is added. With a
                                    // selected first alternate that is not ZZZZ, the ALTN2 message
                                    // is added, unless ALT2 is already ZZZZ.
                                    if (SelectedALT1Airport == null)
                                    {
                                        messageBoxMessageList.Add(NotificationStrings.NOTIFICATIONS_ALTN1_ZZZZ_STRING);
                                    }
                                    else if (IsALT1Selected)
                                    {
                                        if (SelectedALT1Airport.Airport.Identifier != "ZZZZ" && (SelectedALT2Airport == null || SelectedALT2Airport.Airport.Identifier != "ZZZZ"))
                                        {
                                            messageBoxMessageList.Add(NotificationStrings.NOTIFICATIONS_ALTN2_ZZZZ_STRING);
                                        }
                                    }

                                    // The placeholder goes into ALT2 when ALT1 is selected and
                                    // holds a real airport, and into ALT1 otherwise. For example,
                                    // ALT1 set to a named aerodrome and selected means that ALT2
                                    // becomes the placeholder.
                                    if (IsALT1Selected && SelectedALT1Airport.Airport.Identifier != "ZZZZ")
                                    {                                      
                                        this.m_SelectedAlt2Airport = SingleAirportToDisplayItem(AssociatedUser, m_otherAltnAirport);
                                        this.m_FlightSpec.ALT2 = m_otherAltnAirport.ToDTOAirport();
                                        RaisePropertyChanged(() => SelectedALT2Airport);
                                    }
                                    else
                                    {
                                        this.m_SelectedAlt1Airport = SingleAirportToDisplayItem(AssociatedUser, m_otherAltnAirport);
                                        this.m_FlightSpec.ALT1 = m_otherAltnAirport.ToDTOAirport();
                                        RaisePropertyChanged(() => SelectedALT1Airport);
                                    }
                                }
                                break;
                            // These indicators need no change to the flight fields, so they are
                            // only passed over.
                            case Item18Fields.DOF_STUB:
                                break;
                            case Item18Fields.RIF:
                                break;
                            case Item18Fields.RALT:
                                break;
                            case Item18Fields.STS:
                                break;
                            default:
                                break;
                        }
                    }

                    if (autoSelectedEquipmentsCodes.Count > 0)
                    {
                        // EET and PBN can yield the same equipment code, so duplicates are removed
                        // before the notification is built.
                        autoSelectedEquipmentsCodes = autoSelectedEquipmentsCodes.Distinct().ToList();
                    }

                    // This string is always added, so the list is never empty at the check below.
                    // The blank-text test that follows suppresses the alert when nothing but empty
                    // text was collected.
                    messageBoxMessageList.Add(GetAutoSelectedEquipsNotification(autoSelectedEquipmentsCodes, isAutoSelectedEquips));
                    if (messageBoxMessageList.Count > 0)
                    {
                        var message = String.Join("\n", messageBoxMessageList);
                        if (!string.IsNullOrWhiteSpace(message) && IsAutoValNotificationsChecked)
                        {
                            // The alert is shown only when notifications are enabled, which is why
                            // PromptForUserDefinedAirports clears that flag for its own updates.
                            RadWindow.Alert(new DialogParameters
                            {
                                Header = new ContentPresenter { Content = NotificationStrings.NOTIFICATIONS_MESSAGEBOX_CAPTION_STRING },
                                Content = message,
                                Theme = new Telerik.Windows.Controls.Office_SilverTheme()
                            });
                        }
                    }
                }
            }

            /// <summary>
            /// Parses the DOF value as six digits in the invariant culture. The two-digit year is
            /// resolved by that culture's calendar rule. It returns true only when the calendar day
            /// differs from DepartureDate.
            /// </summary>
            private bool OtherInfoToDepartureDate(ASOtherInfoSelector.ASOtherInfoItem dof)
            {
                bool hasChanged = false;
                DateTime result;
                if (DateTime.TryParseExact(dof.ItemValue, "yyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out result))
                {
                    if (result.Year != DepartureDate.Year || result.Month != DepartureDate.Month || result.Day != DepartureDate.Day)
                    {
                        hasChanged = true;
                    }
                    // The departure hour and minute come from Time as HHmm. For example, "0945"
                    // gives 09:45 on the parsed day. A Time shorter than four characters, or one
                    // that is not numeric, makes this throw.
                    int hours = int.Parse(Time.Substring(0, 2));
                    int minutes = int.Parse(Time.Substring(2, 2));
                    // Seconds are reset to zero. An hour above 23 or a minute above 59 makes the
                    // DateTime constructor throw.
                    this.m_FlightSpec.DepartureTime = new DateTime(result.Year, result.Month, result.Day, hours, minutes, 0);
                }
                // Raised whether or not parsing succeeded, so bindings re-read DepartureDate in
                // both cases. A failed parse leaves DepartureTime unchanged and returns false.
                RaisePropertyChanged(() => DepartureDate);
                return hasChanged;
            }


            #endregion Private Methods
    }
}
