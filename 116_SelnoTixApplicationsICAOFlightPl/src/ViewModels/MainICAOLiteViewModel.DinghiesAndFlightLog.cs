/*
 * Binds the dinghy, colour-and-markings, remarks and pilot-in-command fields of the flight plan
 * form to the shared flight specification, and builds or adopts the flight log behind the form.
 * Every setter here writes into m_FlightSpec, raises its own change notification and asks the ATC
 * view model to refresh its preview. The dinghy properties form a chain: IsDinghiesChecked drives
 * four enabled flags, and each flag writes through to its value property, using cached m_ fields
 * to restore values after clearing them. The parameterless InitializeFlightLog builds a new
 * specification with default nested objects. The overload adopts an existing log, resolves its
 * airports, derives checkbox fields and then raises notifications for the bound properties.
 */
using SelnoTix.FlightPlanningViewBaseClasses;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.ASOtherInfoSelector;
using ASInterfaces.UserInterfaces;
using System;
using System.Linq;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.UIUtilities.ASAirportSelector;
using System.Globalization;
using ASConfiguration;
using SelnoTix.Applications.ICAOFlightPlanningLite.Enums;
using SelnoTix.NavigationDatabase.Interfaces;
using System.Windows;
using Telerik.Windows.Controls;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace SelnoTix.Applications.ICAOFlightPlanningLite.ViewModels
{
    public partial class MainICAOLiteViewModel : ASMainViewModelBase, IDisposable
    {
        /// <summary>
        /// Shows the dinghy capacity from the specification as text. The setter also copies the
        /// parsed number into m_DinghiesCapacity, so the value can be restored when dinghies are
        /// enabled again after being cleared.
        /// </summary>
        public string DinghiesCapacity
        {
            get
            {
                return m_FlightSpec.Aircraft.AircraftATCInfo.DinghiesCapacity.ToString();
            }
            set
            {
                // A null value is ignored entirely: the specification, the cache, the notification
                // and the preview all stay as they were. IsDinghiesCapacityEnabled relies on this
                // when it passes null on disable. IsDinghiesChecked zeroes the stored capacity
                // separately.
                if (value != null)
                {
                    // NumberStyles.Any with the invariant culture accepts input such as " 1,000 "
                    // as 1000. An empty or non-numeric string throws a FormatException out of the
                    // setter.
                    m_FlightSpec.Aircraft.AircraftATCInfo.DinghiesCapacity = int.Parse(value, NumberStyles.Any,
                        CultureInfo.InvariantCulture);
                    m_DinghiesCapacity = m_FlightSpec.Aircraft.AircraftATCInfo.DinghiesCapacity;
                    RaisePropertyChanged(() => DinghiesCapacity);
                    m_ATCViewModel.RefreshPreview();
                }
            }
        }

        /// <summary>
        /// The setter stores any value, null included, in the specification. The value is cached in
        /// m_DinghiesColour only when it is not blank, so disabling the field (which passes null)
        /// keeps the last real colour for later restoration.
        /// </summary>
        public string DinghiesColour
        {
            get
            {
                return m_FlightSpec.Aircraft.AircraftATCInfo.DinghiesColor;
            }
            set
            {
                m_FlightSpec.Aircraft.AircraftATCInfo.DinghiesColor = value;
                if (!String.IsNullOrWhiteSpace(value))
                {
                    m_DinghiesColour = value;
                }
                RaisePropertyChanged(() => DinghiesColour);
                m_ATCViewModel.RefreshPreview();
            }
        }

        /// <summary>
        /// Checked means no dinghies are carried. The defaults, and a loaded log with zero
        /// dinghies, both start it as true. Setting it runs the four enabled setters first, and
        /// each of them pushes a cached value or null into its field. After that, the dinghy count
        /// and capacity are written again.
        /// </summary>
        public bool IsDinghiesChecked
        {
            get
            {
                return isDinghiesChecked;
            }
            set
            {
                isDinghiesChecked = value;
                // IsCoverEnabled also rewrites IsCoverChecked to equal this value. Checking
                // dinghies therefore leaves DinghiesCovered false. Unchecking sets DinghiesCovered
                // to true, and any earlier cover choice is lost.
                IsCoverEnabled = !value;
                IsDinghiesColourEnabled = !value;
                IsDinghiesCapacityEnabled = !value;
                IsDinghiesNumberEnabled = !value;
                if (value)
                {
                    // Zeroed last, after the enabled setters have run, so the specification ends
                    // with no dinghies. This holds even though a null capacity is ignored by
                    // DinghiesCapacity.
                    m_FlightSpec.Aircraft.AircraftATCInfo.NumberOfDinghies = 0;
                    m_FlightSpec.Aircraft.AircraftATCInfo.DinghiesCapacity = 0;
                }
                else
                {
                    // Restores the cached number and capacity. These are the last values typed in,
                    // or 1 and 0 after the parameterless initialisation.
                    m_FlightSpec.Aircraft.AircraftATCInfo.NumberOfDinghies = m_DinghiesNumber;
                    m_FlightSpec.Aircraft.AircraftATCInfo.DinghiesCapacity = m_DinghiesCapacity;
                }
                RaisePropertyChanged(() => IsDinghiesChecked);
                m_ATCViewModel.RefreshPreview();
            }
        }

        /// <summary>
        /// Inverse of DinghiesCovered: the box is checked when the dinghies are not covered.
        /// </summary>
        public bool IsCoverChecked
        {
            get
            {
                return !m_FlightSpec.Aircraft.AircraftATCInfo.DinghiesCovered;
            }
            set
            {
                m_FlightSpec.Aircraft.AircraftATCInfo.DinghiesCovered = !value;
                RaisePropertyChanged(() => IsCoverChecked);
                m_ATCViewModel.RefreshPreview();
            }
        }

        /// <summary>
        /// Toggling this flag resets the cover state instead of keeping the user's choice. Enabling
        /// it sets IsCoverChecked to false, which makes DinghiesCovered true. Disabling it sets
        /// IsCoverChecked to true, which makes DinghiesCovered false.
        /// </summary>
        public bool IsCoverEnabled
        {
            get
            {
                return isCoverEnabled;
            }
            set
            {
                isCoverEnabled = value;
                IsCoverChecked = !value;
                RaisePropertyChanged(() => IsCoverEnabled);
            }
        }

        public bool IsDinghiesNumberEnabled
        {
            get
            {
                return isDinghiesNumberEnabled;
            }
            set
            {
                isDinghiesNumberEnabled = value;
                // Enabling pushes the cached number back as text; disabling pushes null.
                DinghiesNumber = value ? m_DinghiesNumber.ToString() : null;
                RaisePropertyChanged(() => IsDinghiesNumberEnabled);
            }
        }

        public bool IsDinghiesCapacityEnabled
        {
            get
            {
                return isDinghiesCapacityEnabled;
            }
            set
            {
                isDinghiesCapacityEnabled = value;
                // On disable, null reaches the DinghiesCapacity setter, which ignores it. The
                // stored capacity is only cleared by IsDinghiesChecked afterwards.
                DinghiesCapacity = value ? m_DinghiesCapacity.ToString() : null;
                RaisePropertyChanged(() => IsDinghiesCapacityEnabled);
            }
        }

        public bool IsDinghiesColourEnabled
        {
            get
            {
                return isDinghiesColourEnabled;
            }
            set
            {
                isDinghiesColourEnabled = value;
                // On disable, null is written into the specification, while m_DinghiesColour keeps
                // the last non-blank colour. Enabling writes that cached colour back.
                DinghiesColour = value ? m_DinghiesColour : null;
                RaisePropertyChanged(() => IsDinghiesColourEnabled);
            }
        }

        public string AircraftColourMarkings
        {
            get
            {
                return m_FlightSpec.Aircraft.AircraftATCInfo.AircraftColorAndMarkings;
            }
            set
            {
                m_FlightSpec.Aircraft.AircraftATCInfo.AircraftColorAndMarkings = value;
                RaisePropertyChanged(() => AircraftColourMarkings);
                m_ATCViewModel.RefreshPreview();
            }
        }

        /// <summary>
        /// The setter writes to both the supplementary info and the aircraft ATC info, keeping the
        /// two in step. The getter reads only the supplementary copy.
        /// </summary>
        public string Remarks
        {
            get
            {
                return m_FlightSpec.ATCData.ATCSupplementaryInfo.Remarks;
            }
            set
            { 
                m_FlightSpec.ATCData.ATCSupplementaryInfo.Remarks = value;
                m_FlightSpec.Aircraft.AircraftATCInfo.Remarks = value;
                RaisePropertyChanged(() => Remarks);
                m_ATCViewModel.RefreshPreview();
            }
        }

        public string PilotInCommand
        {
            get
            {
                return m_FlightSpec.ATCData.ATCSupplementaryInfo.PilotInComand;
            }
            set
            {
                // The specification member is spelled PilotInComand; the bound property is
                // PilotInCommand.
                m_FlightSpec.ATCData.ATCSupplementaryInfo.PilotInComand = value;
                RaisePropertyChanged(() => PilotInCommand);
                m_ATCViewModel.RefreshPreview();
            }
        }

        /// <summary>
        /// The ATC and dispatch view models receive whatever log m_FlightLog holds at the moment of
        /// the call. The setters in this file call m_ATCViewModel.RefreshPreview, so this method
        /// must have run before any of them is used.
        /// </summary>
        private void InitializeViewModels()
        {
            m_BannerViewModel = new BannerViewModel();
            m_ATCViewModel = new ATCViewModel(m_FlightLog);
            m_DispatchViewModel = new DispatchViewModel(m_FlightLog);
        }

        /// <summary>
        /// The new log holds references to m_FlightSpec and m_FlightTimes, so edits made through
        /// the properties land directly in this log. Backing fields are set directly here, and no
        /// notifications or preview refreshes are raised.
        /// </summary>
        private void InitializeFlightLog()
        {
            m_FlightSpec = new EDTOFlightSpecification();
            m_FlightTimes = new EDTOFlightTimes();
            m_FlightLog = new EDTOFlightLog
            {
                FlightSpecification = m_FlightSpec,
                FlightTimes = m_FlightTimes
            };

            // Falls back to the default user when no user is associated with this view model.
            var user = AssociatedUser ?? EApplication.DefaultUserInstance.User;
            m_FlightSpec.UserName = user.UserName.UserName;
            m_FlightSpec.AccountICAO = user.CurrentAccount.ICAO_ID;

            m_FlightSpec.User = new EDTOUser
            {
                UserName = user.UserName.UserName
            };

            m_FlightSpec.User.Account = new EDTOAccount
            {
                AccountICAO = user.CurrentAccount.ICAO_ID,
                AccountName = user.CurrentAccount.Name
            };

            // True airspeed starts at 0 knots.
            m_FlightSpec.Aircraft = new EDTOAircraft
            {
                TrueAirSpeed = new EDTOSpeed
                {
                    Unit = SpeedUnit.Knots,
                    Value = 0
                }
            };

            // The nested equipment objects are created up front because the property getters walk
            // chains such as Aircraft.AircraftATCInfo.AircraftEquipment without null checks.
            m_FlightSpec.Aircraft.AircraftATCInfo = new EDTOAircraftATCInfo();

            m_FlightSpec.Aircraft.AircraftATCInfo.AircraftEquipment = new EDTOAircraftEquipment();
            m_FlightSpec.Aircraft.AircraftATCInfo.AircraftEquipment.PerformanceBasedNavigation = 
                new EDTOPerformanceBasedNavigationCapabilities();
            m_FlightSpec.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment = new EDTORadioAndNavigationEquipment();
            m_FlightSpec.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.ACARSEquipment = new EDTOACARSEquipment();
            m_FlightSpec.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.CPDLCEquipment = new EDTOCPDLCEquipment();
            m_FlightSpec.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.RTFEquipment = new EDTORTFEquipment();

            m_FlightSpec.Aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment = new EDTOSSREquipment();
            m_FlightSpec.Aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ADSCapabilities = new EDTOADSCapabilities();
            m_FlightSpec.Aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ModeS = new EDTOModeSCapabilities
            {
                ModeSCapable = true
            };

            // The equipment flags default to true. The overload inverts them into checkbox fields,
            // so these defaults correspond to unchecked boxes.
            m_FlightSpec.Aircraft.AircraftATCInfo.AircraftFrequencyAvailability = new EDTOAircraftFrequencyAvaliability
            {
                ELT = true,
                UHF = true,
                VHF = true
            };
            m_FlightSpec.Aircraft.AircraftATCInfo.AircraftLifeJacketEquipment = new EDTOAircraftLifeJacketEquipment
            {
                Fluorescent = true,
                Lights = true,
                UHF = true,
                VHF = true
            };
            m_FlightSpec.Aircraft.AircraftATCInfo.AircraftSurvivalEquipment = new EDTOAircraftSurvivalEquipment
            {
                Desert = true,
                Jungle = true,
                Maritime = true,
                Polar = true
            };


            m_FlightSpec.Aircraft.AircraftTypeSpecification = new EDTOAircraftTypeSpecification();
            m_FlightSpec.Aircraft.AircraftTypeSpecification.AircraftType = new EDTOAircraftType();

            m_FlightSpec.PaxCompartmentList = new EDTOPaxCompartmentList();
            
            m_FlightSpec.ATCData = new EDTOFlightATCData();
            m_FlightSpec.ATCData.ATCOtherItemFieldList = new EDTOATCOtherItemFieldList();
            m_FlightSpec.ATCData.ATCSupplementaryInfo = new EDTOATCFlightSupplementaryInfo();
            m_FlightSpec.ATCData.NumberOfAircrafts = 1;

            // Empty strings make the Remarks and PilotInCommand getters return "" rather than
            // null.
            m_FlightSpec.ATCData.ATCSupplementaryInfo.Remarks = string.Empty;
            m_FlightSpec.ATCData.ATCSupplementaryInfo.PilotInComand = string.Empty;

            // Today's local date, at midnight.
            m_FlightSpec.DepartureTime = DateTime.Now.Date;

            // Flight-level unit F allows three digits. The overload uses four digits only for
            // units M and S.
            m_SelectedLevelUnit = CruisingLevelUnit.F;
            m_FlightSpec.FilingFlightLevelUnit = EDTOFlightLevelUnit.F;
            m_MaxFlightLevelLength = 3;
            m_SelectedSpeedUnit = CruisingSpeedUnit.N;
            // Kept in the field and in the specification as the string "0".
            m_PersonsOnBoard = "0";
            m_FlightSpec.ATCData.ATCSupplementaryInfo.PersonsOnBoard = m_PersonsOnBoard;

           m_FlightSpec.ATCData.ATCFlightType = ToDTOFlightType(TypeOfFlight.G);
            m_FlightSpec.ATCData.FlightRules = ToDTOFlightRules(FlightRule.I);
            m_FlightSpec.Aircraft.AircraftTypeSpecification.AircraftType.WakeTurbulenceCategory = ToDTOAircraftWakeTurbulenceCategory(WakeTurbulenceCategory.M);


            // These defaults match the state that IsDinghiesChecked = true would produce: no
            // dinghies, all four fields disabled, and DinghiesCovered false. A cached count of 1
            // means that unchecking the box later restores one dinghy.
            m_DinghiesNumber = 1;
            isDinghiesChecked = true;
            isCoverEnabled = false;
            m_FlightSpec.Aircraft.AircraftATCInfo.DinghiesCovered = false;
            isDinghiesColourEnabled = false;
            isDinghiesCapacityEnabled = false;
            isDinghiesNumberEnabled = false;
        }

        /// <summary>
        /// Adopts the supplied log, so later edits change its objects directly. Units, airports,
        /// the flight level and checkbox states are derived into backing fields without going
        /// through the setters. Notifications are then raised in one batch at the end.
        /// </summary>
        private void InitializeFlightLog(EDTOFlightLog dtoFlightLog)
        {
            m_FlightLog = dtoFlightLog;
            m_FlightSpec = dtoFlightLog.FlightSpecification;
            m_FlightTimes = dtoFlightLog.FlightTimes;
            m_SelectedLevelUnit = FromFilingFlightLevelUnit(m_FlightSpec);
            m_SelectedSpeedUnit = FromFilingSpeedUnit(m_FlightSpec);

            // For example, a filed unit of M or S gives a maximum of 4 characters, and F gives 3.
            m_MaxFlightLevelLength = m_SelectedLevelUnit == CruisingLevelUnit.M || m_SelectedLevelUnit == CruisingLevelUnit.S ? 4 : 3;

            if (m_FlightSpec.DepartureAirport != null)
            {
                // ZZZZ is the ICAO indicator for an aerodrome that has no location code. In that
                // case the filed position is copied into the "other" departure airport, with the
                // elevation converted to an integer. The other-departure item is marked selected
                // whether or not a position is present.
                if (m_FlightSpec.DepartureAirport.Identifier.Equals("ZZZZ", StringComparison.InvariantCultureIgnoreCase))
                {
                    if (m_FlightSpec.DepartureAirport.Position != null)
                    {
                        var position = m_FlightSpec.DepartureAirport.Position;
                        m_otherDepAirport.SetPosition(new ASSphereCoord3D(position.Latitude, position.Longitude, Convert.ToInt32(position.Elevation)));
                    }
                    m_SelectedDepAirport = new NewAirportDisplayItem { Airport = m_otherDepAirport };
                    m_OtherDepAirportItem.IsSelected = true;
                }
                else
                {
                    // A regular departure airport is resolved by its ICAO identifier. If the
                    // lookup result is not an EAirport, the cast gives null.
                    var airport = AirportManagerInstance.GetAirportByICAO(m_FlightSpec.DepartureAirport.Identifier);
                    m_SelectedDepAirport = SingleAirportToDisplayItem(AssociatedUser, airport as EAirport);
                }
            }
            if (m_FlightSpec.DestinationAirport != null)
            {
                // Same handling as departure, except that the other-destination item is marked
                // selected only when the filed destination has a position.
                if (m_FlightSpec.DestinationAirport.Identifier.Equals("ZZZZ", StringComparison.InvariantCultureIgnoreCase))
                {
                    if (m_FlightSpec.DestinationAirport.Position != null)
                    {
                        var position = m_FlightSpec.DestinationAirport.Position;
                        m_otherDestAirport.SetPosition(new ASSphereCoord3D(position.Latitude, position.Longitude, Convert.ToInt32(position.Elevation)));
                        m_OtherDestAirportItem.IsSelected = true;
                    }
                    m_SelectedDestAirport = new NewAirportDisplayItem { Airport = m_otherDestAirport };

                }
                else
                {
                    var airport = AirportManagerInstance.GetAirportByICAO(m_FlightSpec.DestinationAirport.Identifier);
                    m_SelectedDestAirport = SingleAirportToDisplayItem(AssociatedUser, airport as EAirport);
                }
            }
            // Alternates are always looked up by identifier; they get no ZZZZ handling.
            if (m_FlightSpec.ALT1 != null)
            {
                var airport = AirportManagerInstance.GetAirportByICAO(m_FlightSpec.ALT1.Identifier);
                m_SelectedAlt1Airport = SingleAirportToDisplayItem(AssociatedUser, airport as EAirport);
            }
            if (m_FlightSpec.ALT2 != null)
            {
                var airport = AirportManagerInstance.GetAirportByICAO(m_FlightSpec.ALT2.Identifier);
                m_SelectedAlt2Airport = SingleAirportToDisplayItem(AssociatedUser, airport as EAirport);
            }

            m_LevelValue = FormatFlightLevel(m_FlightSpec.Flightlevel, m_SelectedLevelUnit);

            m_PersonsOnBoard = m_FlightSpec.ATCData.ATCSupplementaryInfo.PersonsOnBoard;

            // Cover is enabled exactly when DinghiesCovered is true. This is overwritten below
            // from the dinghy count whenever the ATC info exists.
            isCoverEnabled = !IsCoverChecked;

            if (m_FlightSpec != null && m_FlightSpec.Aircraft != null && m_FlightSpec.Aircraft.AircraftATCInfo != null && m_FlightSpec.Aircraft.AircraftATCInfo.AircraftEquipment != null)
            {
                if (m_FlightSpec.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment != null)
                {
                    // The equipment codes are taken from the equipment objects' ToString results.
                    m_Equipments_A_Code = dtoFlightLog.FlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.RadioAndNavEquipment.ToString();
                }

                if (m_FlightSpec.Aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment != null)
                {
                    m_Equipments_B_Code = dtoFlightLog.FlightSpecification.Aircraft.AircraftATCInfo.AircraftEquipment.SurveillanceEquipment.ToString();
                }
            }

            if (m_FlightSpec != null && m_FlightSpec.Aircraft != null && m_FlightSpec.Aircraft.AircraftATCInfo != null && m_FlightSpec.Aircraft.AircraftATCInfo.AircraftSurvivalEquipment != null)
            {
                // Each box is checked when the matching equipment is absent. For example, Polar =
                // false with the other three true gives isPolarChecked = true, while the aggregate
                // stays false; the aggregate is true only when all four are absent.
                isPolarChecked = !m_FlightSpec.Aircraft.AircraftATCInfo.AircraftSurvivalEquipment.Polar;
                isDessertChecked = !m_FlightSpec.Aircraft.AircraftATCInfo.AircraftSurvivalEquipment.Desert;
                isMaritimeChecked = !m_FlightSpec.Aircraft.AircraftATCInfo.AircraftSurvivalEquipment.Maritime;
                isJungleChecked = !m_FlightSpec.Aircraft.AircraftATCInfo.AircraftSurvivalEquipment.Jungle;

                isSurvivalEquipmentsChecked = isPolarChecked && isDessertChecked && isMaritimeChecked && isJungleChecked;
            }

            if (m_FlightSpec != null && m_FlightSpec.Aircraft != null && m_FlightSpec.Aircraft.AircraftATCInfo != null && m_FlightSpec.Aircraft.AircraftATCInfo.AircraftLifeJacketEquipment != null)
            {
                // Same inversion for life jackets: a box is checked when the feature is absent,
                // and isJacketsChecked requires all four.
                is_J_LightChecked = !m_FlightSpec.Aircraft.AircraftATCInfo.AircraftLifeJacketEquipment.Lights;
                is_J_FlouresChecked = !m_FlightSpec.Aircraft.AircraftATCInfo.AircraftLifeJacketEquipment.Fluorescent;
                is_J_UHFChecked = !m_FlightSpec.Aircraft.AircraftATCInfo.AircraftLifeJacketEquipment.UHF;
                is_J_VHFChecked = !m_FlightSpec.Aircraft.AircraftATCInfo.AircraftLifeJacketEquipment.VHF;

                isJacketsChecked = is_J_LightChecked && is_J_FlouresChecked && is_J_UHFChecked && is_J_VHFChecked;
            }

            if (m_FlightSpec != null && m_FlightSpec.Aircraft != null && m_FlightSpec.Aircraft.AircraftATCInfo != null)
            {
                // Derived from the dinghy count. Zero gives a checked box with all four fields
                // disabled; any other count, such as 2, gives an unchecked box with all four
                // fields enabled.
                isDinghiesChecked = m_FlightSpec.Aircraft.AircraftATCInfo.NumberOfDinghies == 0;
                isCoverEnabled = m_FlightSpec.Aircraft.AircraftATCInfo.NumberOfDinghies != 0;
                isDinghiesColourEnabled = m_FlightSpec.Aircraft.AircraftATCInfo.NumberOfDinghies != 0;
                isDinghiesCapacityEnabled = m_FlightSpec.Aircraft.AircraftATCInfo.NumberOfDinghies != 0;
                isDinghiesNumberEnabled = m_FlightSpec.Aircraft.AircraftATCInfo.NumberOfDinghies != 0;
            }

            // The backing fields above were set directly, so the view would not see them without
            // these notifications. They prompt the view to reread the displayed properties from
            // the adopted log.
            RaisePropertyChanged(() => AircraftID);
            RaisePropertyChanged(() => NumOfFlights);
            RaisePropertyChanged(() => AircraftType);
            RaisePropertyChanged(() => SelectedFlightType);
            RaisePropertyChanged(() => SelectedFlightRule);
            RaisePropertyChanged(() => SelectedWakeTurb);
            RaisePropertyChanged(() => OtherInfoCode);
            RaisePropertyChanged(() => Time);
            RaisePropertyChanged(() => Route);
            RaisePropertyChanged(() => DepartureDate);
            RaisePropertyChanged(() => TotalEET);
            RaisePropertyChanged(() => Endurance);
            RaisePropertyChanged(() => SelectedLevelUnit);
            RaisePropertyChanged(() => SelectedSpeedUnit);
            RaisePropertyChanged(() => MaxFlightLevelLength);
            RaisePropertyChanged(() => LevelValue);
            RaisePropertyChanged(() => Equipments_A_Code);
            RaisePropertyChanged(() => Equipments_B_Code);

            RaisePropertyChanged(() => IsVFRChecked);

            RaisePropertyChanged(() => CruisingSpeedValue);
            RaisePropertyChanged(() => Is_R_UHFChecked);
            RaisePropertyChanged(() => Is_R_VHFChecked);
            RaisePropertyChanged(() => Is_R_ELTChecked);

            RaisePropertyChanged(() => IsSurvivalEquipmentsChecked);
            RaisePropertyChanged(() => IsPolarChecked);
            RaisePropertyChanged(() => IsDessertChecked);
            RaisePropertyChanged(() => IsMaritimeChecked);
            RaisePropertyChanged(() => IsJungleChecked);

            RaisePropertyChanged(() => Is_J_LightChecked);
            RaisePropertyChanged(() => Is_J_FlouresChecked);
            RaisePropertyChanged(() => Is_J_UHFChecked);
            RaisePropertyChanged(() => Is_J_VHFChecked);
            RaisePropertyChanged(() => IsJacketsChecked);

            RaisePropertyChanged(() => PersonsOnBoard);

            RaisePropertyChanged(() => DinghiesNumber);
            RaisePropertyChanged(() => DinghiesCapacity);
            RaisePropertyChanged(() => DinghiesColour);
            RaisePropertyChanged(() => IsCoverChecked);
            RaisePropertyChanged(() => IsCoverEnabled);
            RaisePropertyChanged(() => IsDinghiesChecked);
            RaisePropertyChanged(() => IsDinghiesColourEnabled);
            RaisePropertyChanged(() => IsDinghiesCapacityEnabled);
            RaisePropertyChanged(() => IsDinghiesNumberEnabled);

            RaisePropertyChanged(() => Remarks);
            RaisePropertyChanged(() => AircraftColourMarkings);
            RaisePropertyChanged(() => PilotInCommand);

            RaisePropertyChanged(() => SelectedDepAirport);
            RaisePropertyChanged(() => SelectedDestAirport);
            RaisePropertyChanged(() => SelectedALT1Airport);
            RaisePropertyChanged(() => SelectedALT2Airport);
        }


    }
}
