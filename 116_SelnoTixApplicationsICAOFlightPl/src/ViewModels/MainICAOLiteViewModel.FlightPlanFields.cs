/*
 * Holds the flight plan form fields that the ICAO view binds to: airports, departure date and
 * time, total EET, endurance, cruising speed and level, radio, survival and life-jacket equipment,
 * persons on board and dinghies. Nearly every setter writes straight into the shared m_FlightSpec
 * or m_FlightTimes objects, raises change notifications, and then calls
 * m_ATCViewModel.RefreshPreview so the preview is rebuilt from that data. Choosing the ZZZZ
 * airport code links an airport property to the other-info items through
 * PromptForUserDefinedAirports. Equipment checkboxes store the opposite of their checked state in
 * the aircraft ATC info. Group checkboxes for survival equipment and jackets are kept consistent
 * with their members.
 */
#region Usings

using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Linq;
using SelnoTix.Applications.ICAOFlightPlanningLite.Enums;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.Airport.Validation;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.FlightPlanning.ViewModel;
using SelnoTix.FlightPlanningViewBaseClasses;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.UIInfrastructure.Ribbon;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.ASAirportSelector;
using SelnoTix.UIUtilities.ASOtherInfoSelector;
using SelnoTix.Utility.ASUnits.Length;
using ASInterfaces.UserInterfaces;
using Strings = SelnoTix.Applications.ICAOFlightPlanningLite.Strings;

#endregion Usings

namespace SelnoTix.Applications.ICAOFlightPlanningLite.ViewModels
{
    public partial class MainICAOLiteViewModel : ASMainViewModelBase, IDisposable
    {
        #region Properties

        #region Airports

        /// <summary>
        /// Gets or sets selected destination airport.
        /// Property can be set to null, in this case, destination airport unassigned in flight spec.
        /// </summary>
        public NewAirportDisplayItem SelectedDestAirport
        {
            get
            {
                return m_SelectedDestAirport;
            }
            set
            {
                // Null clears the destination in the flight spec and in the display, and unticks
                // the DEST other-info item through its stored reference.
                if (value == null)
                {
                    m_FlightSpec.DestinationAirport = null;
                    m_SelectedDestAirport = null;
                    m_OtherDestAirportItem.IsSelected = false;
                }
                else if (SelectedDestAirport != value && value != null)
                {
                    m_FlightSpec.DestinationAirport = value.Airport.ToDTOAirport();
                    // The stored item is rebuilt from the airport through
                    // SingleAirportToDisplayItem rather than keeping the instance that was passed
                    // in.
                    m_SelectedDestAirport = SingleAirportToDisplayItem(AssociatedUser, value.Airport);

                    // ZZZZ is the ICAO code for an aerodrome with no location indicator, so the
                    // user is asked for the details under DEST. Any other code unticks the DEST
                    // other-info item. Single throws unless exactly one item's indicator contains
                    // "DEST".
                    if (value.Airport.Identifier.Trim().Equals("ZZZZ", StringComparison.InvariantCultureIgnoreCase))
                    {
                        PromptForUserDefinedAirports("DEST");
                    }
                    else
                    {
                        AllOtherInfoItems.Single(e => e.ItemIndicator.Contains("DEST")).IsSelected = false;
                    }
                }

                RaisePropertyChanged(() => SelectedDestAirport);
                RaisePropertyChanged(() => IsDestinationSelected);

                m_ATCViewModel.RefreshPreview();
            }
        }

        /// <summary>
        /// Gets or sets selected first alternate airport.
        /// Property can be set to null, in this case, first alternate airport unassigned in flight spec.
        /// </summary>
        public NewAirportDisplayItem SelectedALT1Airport
        {
            get
            {
                return m_SelectedAlt1Airport;
            }
            set
            {
                // Null clears ALT1. The shared ALTN item is only unticked when ALT2 is not also
                // ZZZZ.
                if (value == null)
                {
                    m_FlightSpec.ALT1 = null;
                    m_SelectedAlt1Airport = null;
                    if (m_SelectedAlt2Airport == null || !m_SelectedAlt2Airport.Airport.Identifier.Trim().Equals("ZZZZ", StringComparison.InvariantCultureIgnoreCase))
                    {
                        m_OtherAltnAirportItem.IsSelected = false;
                    }
                }

                // Not an else branch, but the value != null test keeps a null value from reaching
                // this block.
                if (SelectedALT1Airport != value && value != null)
                {
                    m_FlightSpec.ALT1 = value.Airport.ToDTOAirport();
                    m_SelectedAlt1Airport = SingleAirportToDisplayItem(AssociatedUser, value.Airport);

                    // ALT1 and ALT2 share one ALTN other-info item. A ZZZZ alternate prompts for
                    // it. A real airport unticks it only if ALT2 is not still ZZZZ, because ALT2
                    // would still need that item.
                    if (value.Airport.Identifier.Trim().Equals("ZZZZ", StringComparison.InvariantCultureIgnoreCase))
                    {
                        PromptForUserDefinedAirports("ALTN");
                    }
                    else if (m_SelectedAlt2Airport == null || !m_SelectedAlt2Airport.Airport.Identifier.Trim().Equals("ZZZZ", StringComparison.InvariantCultureIgnoreCase))
                    {
                        AllOtherInfoItems.Single(e => e.ItemIndicator.Contains("ALTN")).IsSelected = false;
                    }
                }

                RaisePropertyChanged(() => SelectedALT1Airport);
                RaisePropertyChanged(() => IsALT1Selected);

                m_ATCViewModel.RefreshPreview();
            }
        }

        /// <summary>
        /// Gets or sets selected second alternate airport.
        /// Property can be set to null, in this case, second alternate airport unassigned in flight spec.
        /// </summary>
        public NewAirportDisplayItem SelectedALT2Airport
        {
            get
            {
                return m_SelectedAlt2Airport;
            }
            set
            {
                if (value == null)
                {
                    m_FlightSpec.ALT2 = null;
                    m_SelectedAlt2Airport = null;
                    // This mirrors ALT1: clearing ALT2 unticks the shared ALTN item only when ALT1
                    // is not ZZZZ. For example, with ALT1 set to ZZZZ, clearing ALT2 leaves ALTN
                    // ticked.
                    if (m_SelectedAlt1Airport == null || (m_SelectedAlt1Airport != null && !m_SelectedAlt1Airport.Airport.Identifier.Trim().Equals("ZZZZ", StringComparison.InvariantCultureIgnoreCase)))
                    {
                        m_OtherAltnAirportItem.IsSelected = false;
                    }
                }
                else if (m_SelectedAlt2Airport != value && value != null)
                {
                    m_FlightSpec.ALT2 = value.Airport.ToDTOAirport();
                    m_SelectedAlt2Airport = SingleAirportToDisplayItem(AssociatedUser, value.Airport);

                    // A ZZZZ ALT2 prompts for the ALTN details. A real airport unticks ALTN only
                    // if ALT1 does not still depend on it.
                    if (value.Airport.Identifier.Trim().Equals("ZZZZ", StringComparison.InvariantCultureIgnoreCase))
                    {
                        PromptForUserDefinedAirports("ALTN");
                    }
                    else if (m_SelectedAlt1Airport == null || !m_SelectedAlt1Airport.Airport.Identifier.Trim().Equals("ZZZZ", StringComparison.InvariantCultureIgnoreCase))
                    {
                        AllOtherInfoItems.Single(e => e.ItemIndicator.Contains("ALTN")).IsSelected = false;
                    }
                }

                RaisePropertyChanged(() => SelectedALT2Airport);
                RaisePropertyChanged(() => IsALT2Selected);

                m_ATCViewModel.RefreshPreview();
            }
        }

        /// <summary>
        /// Gets a value indicating whether departure airport is selected.
        /// </summary>
        public bool IsDepartureSelected
        {
            get
            {
                return SelectedDepAirport != null;
            }
        }

        /// <summary>
        /// Gets a value indicating whether destination airport is selected.
        /// </summary>
        public bool IsDestinationSelected
        {
            get
            {
                return SelectedDestAirport != null;
            }
        }

        public bool IsALT1Selected
        {
            get
            {
                return SelectedALT1Airport != null;
            }
        }

        public bool IsALT2Selected
        {
            get
            {
                return SelectedALT2Airport != null;
            }
        }

        /// <summary>
        /// Returns null for a null airport. Otherwise the single airport is wrapped in a
        /// one-element list so the list conversion can be reused, and its first result is returned,
        /// or null if it yields nothing.
        /// </summary>
        private NewAirportDisplayItem SingleAirportToDisplayItem(IUser user, IAirport airport)
        {
            if (airport == null)
            {
                return null;
            }

            // just for display filling purposes
            var filteredAirportsList = new List<IAirport>()
            {
                airport,
            };

            // The null is cast to IEAircraftType to pick that overload. It gets the minimum runway
            // length with no aircraft type for the display item.
            ASLength minimumRunwayLength = FlightViewModel.GetMinimumRunwayLength((IEAircraftType)null);

            return ConvertAirportListToAirportDisplayItems(user, filteredAirportsList, null, null, minimumRunwayLength).FirstOrDefault();
        }

        #endregion Airports

        #region Departure time

        /// <summary>
        /// Gets or sets departure time.
        /// Format timespan is H:mm. It is forced to 24hour format.
        /// </summary>
        public string Time
        {
            get
            {
                // The HHmm format gives a 24-hour time with no separator. For example, 09:30
                // becomes "0930".
                return m_FlightSpec.DepartureTime.ToString("HHmm", CultureInfo.InvariantCulture);
            }
            set
            {
                // The date part is kept so that editing the time never moves the flight to another
                // day.
                var year = m_FlightSpec.DepartureTime.Year;
                var month = m_FlightSpec.DepartureTime.Month;
                var day = m_FlightSpec.DepartureTime.Day;

                DateTime time;
                // Only an exact four-digit 24-hour time is accepted. For example, "0930" sets
                // 09:30:00 on the same date. Text such as "930" or "2500" fails to parse and
                // leaves the time unchanged, but notifications and the preview still run.
                if (DateTime.TryParseExact(value, "HHmm", CultureInfo.InvariantCulture, DateTimeStyles.None, out time))
                {
                    m_FlightSpec.DepartureTime = new DateTime(year, month, day, time.Hour, time.Minute, 0);
                }

                RaisePropertyChanged(() => Time);

                m_ATCViewModel.RefreshPreview();
            }
        }

        public DateTime DepartureDate
        {
            get
            {
                return m_FlightSpec.DepartureTime;
            }
            set
            {
                // This is the reverse of Time: the hour and minute are kept and only the calendar
                // date is taken from the value. Seconds are always reset to zero.
                var hours = m_FlightSpec.DepartureTime.Hour;
                var minuts = m_FlightSpec.DepartureTime.Minute;
                m_FlightSpec.DepartureTime = new DateTime(value.Year, value.Month, value.Day, hours, minuts, 0);

                DepartureDateToOtherInfo();

                RaisePropertyChanged(() => DepartureDate);

                m_ATCViewModel.RefreshPreview();
            }
        }

        #endregion Departure time

        #region Total EET

        /// <summary>
        /// Converts the stored value to a TimeSpan according to its unit. Any unit other than hour
        /// or minute is read as seconds. For example, 90 minutes gives 01:30, formatted as "0130".
        /// A null time gives an empty string.
        /// </summary>
        private string ToTimeString(EDTOTime time)
        {
            if (time != null)
            {
                TimeSpan result;
                if (time.Unit == TimeUnit.Hour)
                {
                    result = TimeSpan.FromHours(time.Value);
                }
                else if (time.Unit == TimeUnit.Minute)
                {
                    result = TimeSpan.FromMinutes(time.Value);
                }
                else
                {
                    result = TimeSpan.FromSeconds(time.Value);
                }

                return result.ToString("hhmm", CultureInfo.InvariantCulture);
            }

            return string.Empty;
        }

        /// <summary>
        /// Reads the first two characters as hours and the next two as minutes, and stores the
        /// total in minutes. For example, "0130" gives 90 and "0075" gives 75. Text shorter than
        /// four characters throws ArgumentOutOfRangeException, and non-digit characters throw
        /// FormatException.
        /// </summary>
        private EDTOTime ToDTOTimeMinutes(string value)
        {
            var hourString = value.Substring(0, 2);
            var minuteString = value.Substring(2, 2);

            TimeSpan timeSpan = new TimeSpan(int.Parse(hourString), int.Parse(minuteString), 0);

            var val = (int)timeSpan.TotalMinutes;

            return new EDTOTime()
            {
                Value = val,
                Unit = TimeUnit.Minute//By Default use Minutes
            };
        }

        /// <summary>
        /// Total EET is read from and written to the actual time in m_FlightTimes, in the
        /// four-digit hhmm form used by ToTimeString and ToDTOTimeMinutes.
        /// </summary>
        public string TotalEET
        {
            get
            {
                return ToTimeString(m_FlightTimes.ActualTime);
            }
            set
            {
                m_FlightTimes.ActualTime = ToDTOTimeMinutes(value);

                RaisePropertyChanged(() => TotalEET);

                m_ATCViewModel.RefreshPreview();
            }
        }


        /// <summary>
        /// Gets the text shown while no total EET is entered.
        /// </summary>
        public string TotalEETEmptyContent
        {
            get
            {
                return Strings.MainICAOFPLView_TimeEmptyContent;
            }
        }
        #endregion Total EET

        #region Endurance
        /// <summary>
        /// Uses the same hhmm round trip as TotalEET, but against the ATC endurance in
        /// m_FlightTimes.
        /// </summary>
        public string Endurance
        {
            get
            {
                return ToTimeString(m_FlightTimes.ATCEndurance);
            }
            set
            {
                m_FlightTimes.ATCEndurance = ToDTOTimeMinutes(value);

                RaisePropertyChanged(() => Endurance);

                m_ATCViewModel.RefreshPreview();
            }
        }
        #endregion Endurance

        #region Ribbon
        /// <summary>
        /// Gets or sets ribbon items.
        /// </summary>
        public ObservableCollection<ASRibbonContextPageGroup> RibbonItems
        {
            get
            {
                return _ribbonItems;
            }
            set
            {
                _ribbonItems = value;
                RaisePropertyChanged(() => RibbonItems);
            }
        }
        #endregion Ribbon

        #region Validation & Add to LRF
        /// <summary>
        /// Gets or sets a value indicating whether validation checkbox is checked.
        /// </summary>
        public bool IsAutoValidationChecked
        {
            get
            {
                return isAutoValidationChecked;
            }
            set
            {
                isAutoValidationChecked = value;

                RaisePropertyChanged(() => IsAutoValidationChecked);
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether validation notifications checkbox is checked.
        /// </summary>
        public bool IsAutoValNotificationsChecked
        {
            get
            {
                return isAutoValNotificationsChecked;
            }
            set
            {
                isAutoValNotificationsChecked = value;

                RaisePropertyChanged(() => IsAutoValNotificationsChecked);
            }
        }
        #endregion Validation & Add to LRF

        #region BannerViewModel

        public BannerViewModel BannerViewModel
        {
            get
            {
                return m_BannerViewModel;
            }

            set
            {
                m_BannerViewModel = value;
            }
        }

        #endregion BannerViewModel

        #region Speed
        public int CruisingSpeedValue
        {
            get
            {
                // With no true airspeed set yet, the field shows 0. A stored value is cast to int,
                // so any fraction is cut off.
                if (m_FlightSpec.Aircraft.TrueAirSpeed == null)
                {
                    return 0;
                }

                return (int)m_FlightSpec.Aircraft.TrueAirSpeed.Value;
            }
            set
            {
                // A new speed object is created on every edit, with its unit taken from the
                // currently selected speed unit.
                m_FlightSpec.Aircraft.TrueAirSpeed = new EDTOSpeed()
                {
                    Value = value,
                    Unit = ToFilingSpeedUnit(SelectedSpeedUnit),
                };

                RaisePropertyChanged(() => CruisingSpeedValue);

                m_ATCViewModel.RefreshPreview();
            }
        }

        public CruisingSpeedUnit SelectedSpeedUnit
        {
            get
            {
                return m_SelectedSpeedUnit;
            }
            set
            {
                m_SelectedSpeedUnit = value;

                // Only the unit on an existing speed is replaced. The number is not converted, so
                // 120 stays 120 under the new unit. If no speed is set yet, only the selection is
                // remembered.
                if (m_FlightSpec.Aircraft.TrueAirSpeed != null)
                {
                    m_FlightSpec.Aircraft.TrueAirSpeed.Unit = ToFilingSpeedUnit(value);
                }

                RaisePropertyChanged(() => SelectedSpeedUnit);

                m_ATCViewModel.RefreshPreview();
            }
        }
        #endregion Speed

        #region Level


        public CruisingLevelUnit SelectedLevelUnit
        {
            get
            {
                return m_SelectedLevelUnit;
            }
            set
            {
                m_SelectedLevelUnit = value;
                // Choosing unit V switches the flight to VFR, and any other unit switches it off.
                // This also changes what LevelValue returns.
                IsVFRChecked = value == CruisingLevelUnit.V;

                if (m_FlightSpec?.Aircraft != null)
                {
                    m_FlightSpec.FilingFlightLevelUnit = ToFilingFlightLevelUnit(value);

                    // S and M levels take four digits and the other units take three. The level is
                    // then reformatted for the new unit through LevelValue, whose setter parses it
                    // back into the flight spec.
                    MaxFlightLevelLength = value == CruisingLevelUnit.S || value == CruisingLevelUnit.M ? 4 : 3;
                    LevelValue = FormatFlightLevel(m_FlightSpec.Flightlevel, value);
                }

                RaisePropertyChanged(() => SelectedLevelUnit);

                m_ATCViewModel.RefreshPreview();
            }
        }
        /// <summary>
        /// S and M pad to four digits, for example 350 becomes "0350". A and F divide values above
        /// 999 by ten, so 3500 becomes "350". All other units pad to three digits, for example 45
        /// becomes "045". Switching from M with level 3500 to F therefore stores 350 through
        /// LevelValue.
        /// </summary>
        private string FormatFlightLevel(int flightLevel, CruisingLevelUnit selectedLevel)
        {
            if (selectedLevel == CruisingLevelUnit.M || selectedLevel == CruisingLevelUnit.S)
            {
                return flightLevel.ToString("D4", CultureInfo.InvariantCulture);
            }
            else
            {
                if (selectedLevel == CruisingLevelUnit.A || selectedLevel == CruisingLevelUnit.F)
                {
                    if (flightLevel > 999)
                    {
                        flightLevel /= 10;
                    }
                }

                return flightLevel.ToString("D3", CultureInfo.InvariantCulture);
            }
        }

        /// <summary>
        /// Set by SelectedLevelUnit to 4 for S and M and to 3 otherwise.
        /// </summary>
        public int MaxFlightLevelLength
        {
            get
            {
                return m_MaxFlightLevelLength;
            }
            set
            {
                m_MaxFlightLevelLength = value;
                RaisePropertyChanged(() => MaxFlightLevelLength);
            }
        }

        public string LevelValue
        {
            get
            {
                // While VFR is checked, the VFR label text is shown in place of the stored number,
                // which is kept for when VFR is unchecked.
                if (IsVFRChecked)
                {
                    return Strings.MainICAOFPLView_LevelVFRCheckBoxTxt;
                }

                return m_LevelValue;
            }
            set
            {
                m_LevelValue = value;

                // Text that parses to a non-negative integer becomes the flight level. A negative
                // number leaves the previous level unchanged. Text that does not parse, or empty
                // or whitespace text, sets the level to 0. The raw text is stored in every case.
                if (!string.IsNullOrWhiteSpace(value))
                {
                    try
                    {
                        var level = int.Parse(value);
                        if (level > -1)
                        {
                            m_FlightSpec.Flightlevel = level;
                        }
                    }
                    catch (Exception)
                    {
                        m_FlightSpec.Flightlevel = 0;
                    }
                }
                else
                {
                    m_FlightSpec.Flightlevel = 0;
                }

                RaisePropertyChanged(() => LevelValue);

                m_ATCViewModel.RefreshPreview();
            }
        }

        public string LevelBoxEmptyContent
        {
            get
            {
                return m_LevelEmptyContent;
            }
            set
            {
                m_LevelEmptyContent = value;
                RaisePropertyChanged(() => LevelBoxEmptyContent);
            }
        }

        public string LevelBoxMask
        {
            get
            {
                return m_LevelBoxMask;
            }
            set
            {
                m_LevelBoxMask = value;
                RaisePropertyChanged(() => LevelBoxMask);
            }
        }


        public bool IsVFRChecked
        {
            get
            {
                return m_FlightSpec.IsVFRFlight;
            }
            set
            {
                // VFR is stored in the flight spec. LevelValue and IsLevelBoxEnabled both derive
                // from it, so they are notified too.
                m_FlightSpec.IsVFRFlight = value;
                RaisePropertyChanged(() => IsVFRChecked);
                RaisePropertyChanged(() => IsLevelBoxEnabled);
                RaisePropertyChanged(() => LevelValue);

                m_ATCViewModel.RefreshPreview();
            }
        }

        public bool IsLevelBoxEnabled
        {
            get
            {
                return !IsVFRChecked;
            }
        }
        #endregion Level


        #region Equipment
        #region RadioActive
        public bool Is_R_UHFChecked
        {
            get
            {
                // The checkbox is the inverse of the stored availability flag: checked means the
                // flag is false. The same inversion is used for VHF, ELT, survival and jacket
                // items.
                return !m_FlightSpec.Aircraft.AircraftATCInfo.AircraftFrequencyAvailability.UHF;
            }
            set
            {
                m_FlightSpec.Aircraft.AircraftATCInfo.AircraftFrequencyAvailability.UHF = !value;

                RaisePropertyChanged(() => Is_R_UHFChecked);

                m_ATCViewModel.RefreshPreview();
            }
        }

        public bool Is_R_VHFChecked
        {
            get
            {
                return !m_FlightSpec.Aircraft.AircraftATCInfo.AircraftFrequencyAvailability.VHF;
            }
            set
            {
                m_FlightSpec.Aircraft.AircraftATCInfo.AircraftFrequencyAvailability.VHF = !value;

                RaisePropertyChanged(() => Is_R_VHFChecked);

                m_ATCViewModel.RefreshPreview();
            }
        }

        public bool Is_R_ELTChecked
        {
            get
            {
                return !m_FlightSpec.Aircraft.AircraftATCInfo.AircraftFrequencyAvailability.ELT;
            }
            set
            {
                m_FlightSpec.Aircraft.AircraftATCInfo.AircraftFrequencyAvailability.ELT = !value;

                RaisePropertyChanged(() => Is_R_ELTChecked);

                m_ATCViewModel.RefreshPreview();
            }
        }
        #endregion RadioActive

        #region SurvivalEquipment
        public bool IsSurvivalEquipmentsChecked
        {
            get { return isSurvivalEquipmentsChecked; }
            // Sets every survival item to the same value through its property, so each one also
            // updates its inverted flag and the preview.
            set
            {
                isSurvivalEquipmentsChecked = value;
                IsPolarChecked = value;
                IsDessertChecked = value;
                IsMaritimeChecked = value;
                IsJungleChecked = value;

                RaisePropertyChanged(() => IsSurvivalEquipmentsChecked);
            }
        }

        public bool IsPolarChecked
        {
            get { return isPolarChecked; }
            set
            {
                isPolarChecked = value;

                m_FlightSpec.Aircraft.AircraftATCInfo.AircraftSurvivalEquipment.Polar = !value;

                RaisePropertyChanged(() => IsPolarChecked);
                // The group flag is assigned to the field, not the property, so unticking one item
                // clears the group box without unticking the others. For example, with all four
                // ticked, unticking Polar leaves Desert, Maritime and Jungle ticked.
                isSurvivalEquipmentsChecked = isPolarChecked && isDessertChecked && isMaritimeChecked && isJungleChecked;
                RaisePropertyChanged(() => IsSurvivalEquipmentsChecked);

                m_ATCViewModel.RefreshPreview();
            }
        }

        public bool IsDessertChecked
        {
            get { return isDessertChecked; }
            set
            {
                isDessertChecked = value;

                m_FlightSpec.Aircraft.AircraftATCInfo.AircraftSurvivalEquipment.Desert = !value;

                RaisePropertyChanged(() => IsDessertChecked);
                isSurvivalEquipmentsChecked = isPolarChecked && isDessertChecked && isMaritimeChecked && isJungleChecked;
                RaisePropertyChanged(() => IsSurvivalEquipmentsChecked);

                m_ATCViewModel.RefreshPreview();
            }
        }

        public bool IsMaritimeChecked
        {
            get { return isMaritimeChecked; }
            set
            {
                isMaritimeChecked = value;

                m_FlightSpec.Aircraft.AircraftATCInfo.AircraftSurvivalEquipment.Maritime = !value;

                RaisePropertyChanged(() => IsMaritimeChecked);
                isSurvivalEquipmentsChecked = isPolarChecked && isDessertChecked && isMaritimeChecked && isJungleChecked;
                RaisePropertyChanged(() => IsSurvivalEquipmentsChecked);

                m_ATCViewModel.RefreshPreview();
            }
        }

        public bool IsJungleChecked
        {
            get { return isJungleChecked; }
            set
            {
                isJungleChecked = value;

                m_FlightSpec.Aircraft.AircraftATCInfo.AircraftSurvivalEquipment.Jungle = !value;

                // The group field is recomputed before the notifications here. The other three
                // items notify first, and all four reach the same result.
                isSurvivalEquipmentsChecked = isPolarChecked && isDessertChecked && isMaritimeChecked && isJungleChecked;
                RaisePropertyChanged(() => IsJungleChecked);
                RaisePropertyChanged(() => IsSurvivalEquipmentsChecked);

                m_ATCViewModel.RefreshPreview();
            }
        }
        #endregion SurvivalEquipment

        #region JacketEquipment
        public bool IsJacketsChecked
        {
            get { return isJacketsChecked; }
            // Sets all four jacket items together. Each item's setter writes its inverted flag and
            // refreshes the preview.
            set
            {
                isJacketsChecked = value;
                Is_J_LightChecked = value;
                Is_J_FlouresChecked = value;
                Is_J_UHFChecked = value;
                Is_J_VHFChecked = value;

                RaisePropertyChanged(() => IsJacketsChecked);
            }
        }

        public bool Is_J_LightChecked
        {
            get { return is_J_LightChecked; }
            set
            {
                is_J_LightChecked = value;

                m_FlightSpec.Aircraft.AircraftATCInfo.AircraftLifeJacketEquipment.Lights = !value;
                // Recomputed from the four jacket fields through the field rather than the
                // property, so it does not cascade back into the other items.
                isJacketsChecked = is_J_LightChecked && is_J_FlouresChecked && is_J_UHFChecked && is_J_VHFChecked;
                RaisePropertyChanged(() => Is_J_LightChecked);
                RaisePropertyChanged(() => IsJacketsChecked);

                m_ATCViewModel.RefreshPreview();
            }
        }

        public bool Is_J_FlouresChecked
        {
            get { return is_J_FlouresChecked; }
            set
            {
                is_J_FlouresChecked = value;

                m_FlightSpec.Aircraft.AircraftATCInfo.AircraftLifeJacketEquipment.Fluorescent = !value;
                isJacketsChecked = is_J_LightChecked && is_J_FlouresChecked && is_J_UHFChecked && is_J_VHFChecked;
                RaisePropertyChanged(() => Is_J_FlouresChecked);
                RaisePropertyChanged(() => IsJacketsChecked);

                m_ATCViewModel.RefreshPreview();
            }
        }

        public bool Is_J_UHFChecked
        {
            get { return is_J_UHFChecked; }
            set
            {
                is_J_UHFChecked = value;

                m_FlightSpec.Aircraft.AircraftATCInfo.AircraftLifeJacketEquipment.UHF = !value;
                isJacketsChecked = is_J_LightChecked && is_J_FlouresChecked && is_J_UHFChecked && is_J_VHFChecked;
                RaisePropertyChanged(() => Is_J_UHFChecked);
                RaisePropertyChanged(() => IsJacketsChecked);

                m_ATCViewModel.RefreshPreview();
            }
        }

        public bool Is_J_VHFChecked
        {
            get { return is_J_VHFChecked; }
            set
            {
                is_J_VHFChecked = value;

                m_FlightSpec.Aircraft.AircraftATCInfo.AircraftLifeJacketEquipment.VHF = !value;
                isJacketsChecked = is_J_LightChecked && is_J_FlouresChecked && is_J_UHFChecked && is_J_VHFChecked;
                RaisePropertyChanged(() => Is_J_VHFChecked);
                RaisePropertyChanged(() => IsJacketsChecked);

                m_ATCViewModel.RefreshPreview();
            }
        }
        #endregion JacketEquipment
        #endregion Equipment

        #region Persons on board

        public string PersonsOnBoard
        {
            get
            {
                // While TBN is checked, "TBN" is shown whatever number was entered before.
                if (IsPersonsTBNChecked)
                {
                    return "TBN";
                }

                return m_PersonsOnBoard;
            }
            set
            {
                // Only non-TBN text is remembered locally, so unchecking TBN can restore the last
                // number. The value must not be null.
                if (!value.Equals("TBN", StringComparison.InvariantCultureIgnoreCase))
                {
                    m_PersonsOnBoard = value;
                }

                int result;
                // The flight spec receives only "TBN" in any letter case or text that parses as an
                // integer. Other text is kept for display but leaves the spec value unchanged.
                if (value.Equals("TBN", StringComparison.InvariantCultureIgnoreCase) || int.TryParse(value, NumberStyles.Any, CultureInfo.InvariantCulture, out result))
                {
                    m_FlightSpec.ATCData.ATCSupplementaryInfo.PersonsOnBoard = value;
                }
                m_ATCViewModel.RefreshPreview();

                RaisePropertyChanged(() => PersonsOnBoard);
            }
        }
        public bool IsPersonsTBNChecked
        {
            get
            {
                return isPersonsTBNChecked;
            }

            set
            {
                // The flag must be set before PersonsOnBoard is assigned so that its getter
                // returns "TBN". Unchecking passes the remembered number back through the setter,
                // which writes it to the flight spec again.
                isPersonsTBNChecked = value;
                PersonsOnBoard = value ? "TBN" : m_PersonsOnBoard;
                RaisePropertyChanged(() => IsPersonsTBNChecked);
            }
        }

        public string DinghiesNumber
        {
            get
            {
                // The count is formatted with the current culture, while parsing below uses the
                // invariant culture.
                return m_FlightSpec.Aircraft.AircraftATCInfo.NumberOfDinghies.ToString();
            }
            set
            {
                // A null value is ignored, with no notification. Any other value must parse as an
                // integer under NumberStyles.Any, or int.Parse throws. The parsed count is also
                // copied into m_DinghiesNumber.
                if (value != null)
                {
                    m_FlightSpec.Aircraft.AircraftATCInfo.NumberOfDinghies = int.Parse(value, NumberStyles.Any, CultureInfo.InvariantCulture);
                    m_DinghiesNumber = m_FlightSpec.Aircraft.AircraftATCInfo.NumberOfDinghies;
                    RaisePropertyChanged(() => DinghiesNumber);

                    m_ATCViewModel.RefreshPreview();
                }
            }
        }

        #endregion Persons on board
        #endregion Properties
    }
}
