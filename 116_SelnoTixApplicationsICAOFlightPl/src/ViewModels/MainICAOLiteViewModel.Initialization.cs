/*
 * Sets up the ICAO flight plan view model's state. It fills the option lists from enums, sets
 * default text fields, builds the equipment and other-information selector lists, loads the
 * validation icons, wires a background worker that validates the flight, and builds the ribbon
 * page with its commands and option check boxes. Validation runs on the worker thread: it builds a
 * flight log from m_FlightSpec and m_FlightTimes, passes it to the validation manager, and posts
 * the result to the UI dispatcher as a modal message box. InitializeImages must have run before
 * any validation finishes, because both result dialogs read the icon fields it sets.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using SelnoTix.Applications.ICAOFlightPlanningLite.Enums;
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ASFlight.Entity.FlightValidation;
using SelnoTix.Domain.ASFlight.Mediator;
using SelnoTix.Domain.ASFlight.Mediator.Validation;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.UIInfrastructure.Ribbon;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.ASEquipmentsSelector;
using SelnoTix.UIUtilities.ASMessageBox;
using SelnoTix.UIUtilities.ASOtherInfoSelector;
using GalaSoft.MvvmLight.Threading;
using Telerik.Windows.Controls;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.FlightPlanningViewBaseClasses;

namespace SelnoTix.Applications.ICAOFlightPlanningLite.ViewModels
{
    public partial class MainICAOLiteViewModel : ASMainViewModelBase, IDisposable
    {
        private void InitializeICAOProperties()
        {
            // The message type text comes from the string resources, not from a literal.
            this.messageType = Strings.MainICAOFPLView_Item3TxtValue;

            // Each of these five collections holds every value of its enum, in ascending order of
            // the underlying values as Enum.GetValues returns them. Adding an enum member
            // therefore adds a choice to the view with no change here.
            this.flightRulesCol = new ObservableCollection<FlightRule>(
                Enum.GetValues(typeof(FlightRule)).Cast<FlightRule>( ));

            this.typeOfFlightCol = new ObservableCollection<TypeOfFlight>(
                Enum.GetValues(typeof(TypeOfFlight)).Cast<TypeOfFlight>( ));

            this.wakeTurbCol = new ObservableCollection<WakeTurbulenceCategory>(
                Enum.GetValues(typeof(WakeTurbulenceCategory)).Cast<WakeTurbulenceCategory>( ));

            this.levelUnits = new ObservableCollection<CruisingLevelUnit>(
                Enum.GetValues(typeof(CruisingLevelUnit)).Cast<CruisingLevelUnit>( ));

            this.speedUnits = new ObservableCollection<CruisingSpeedUnit>(
                Enum.GetValues(typeof(CruisingSpeedUnit)).Cast<CruisingSpeedUnit>( ));

            // The mask and the empty-content text for the cruising level box also come from the
            // string resources.
            this.m_LevelBoxMask = Strings.MainICAOFPLView_LevelMask;
            this.m_LevelEmptyContent = Strings.MainICAOFPLView_LevelEmptyContent;

            // The four airport search strings start empty rather than null, so code that reads
            // them before the user types gets a usable string.
            this.m_ALT1AirportSearchString = string.Empty;
            this.m_ALT2AirportSearchString = string.Empty;
            this.m_DestAirportSearchString = string.Empty;
            this.m_DepAirportSearchString = string.Empty;

            // Persons on board is kept as text, and its starting value is the string "0", not an
            // empty field.
            this.m_PersonsOnBoard = "0";
        }

        private void InitializeBackgroundWorker()
        {
            // The handlers are attached once, here. Calling RunWorkerAsync again while a run is
            // still in progress makes BackgroundWorker throw an InvalidOperationException.
            m_BackgroundWorker = new BackgroundWorker();
            m_BackgroundWorker.DoWork += new DoWorkEventHandler(m_BackgroundWorker_DoWork);
            m_BackgroundWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(m_BackgroundWorker_RunWorkerCompleted);
        }

        private void InitializeImages()
        {
            // The .ico images become the large content icon of the result dialogs. The .png images
            // are wrapped in Image controls and used as the dialogs' window icon.
            m_bigValidationSuccessIcon = BitmapLoader.Instance.Load("Validation_OK.ico", ImageCategory.ValidationImages);
            m_bigValidationFailureIcon = BitmapLoader.Instance.Load("Validation_Failed.ico", ImageCategory.ValidationImages);
            m_smallValidationSuccessIcon = new Image() { Source = BitmapLoader.Instance.Load("Validation_OK.png", ImageCategory.ValidationImages) };
            m_smallValidationFailureIcon = new Image() { Source = BitmapLoader.Instance.Load("Validation_Failed.png", ImageCategory.ValidationImages) };
        }

        /// <summary>
        /// This raises after DoWork has returned, including when DoWork catches an exception. It
        /// clears IsBusy a second time; DoWork already cleared it before posting the dialog.
        /// </summary>
        private void m_BackgroundWorker_RunWorkerCompleted( object sender, RunWorkerCompletedEventArgs e )
        {
            IsBusy = false;
        }

        private void m_BackgroundWorker_DoWork( object sender, DoWorkEventArgs e )
        {
            // IsBusy is set from the worker thread, not the UI thread, for the length of the
            // validation call.
            this.IsBusy = true;

            // These defaults stay in place when an exception is thrown. In that case isValid stays
            // false and the user sees the failure dialog with this generic message and header.
            bool isValid = false;
            string msg = "Unable to validate the flight plan due to some unknown errors.";
            string header = "Failed to Validate Flight";
            try
            {
                // The flight log is built from the current flight spec and times at the moment the
                // worker runs. The validation manager singleton then validates it synchronously on
                // this thread.
                EDTOFlightLog fpin = TempHelper.CreateEDTOFlightLog(m_FlightSpec, this.m_FlightTimes);
                EFlightValidationResult validationResult = MNMDTOFlightValidationManager.Instance.ValidateFlight(fpin);

                // IsNMValid decides both the dialog's icons and its text. For an invalid flight,
                // the message shown is the validator's own error text, not a fixed string.
                isValid = validationResult.IsNMValid;
                if (validationResult.IsNMValid)
                {
                    msg = "This flight has been successfully validated.";
                    header = "Valid Flight";
                }
                else
                {
                    // If the validator gives no error text for an invalid flight, the dialog shows
                    // whatever NMValidationError holds.
                    msg = validationResult.NMValidationError;
                    header = "Invalid Flight";
                }
            }
            catch (Exception ex)
            {
                // Log the exception and inform user that an exception has occurred.
                m_Log.CriticalError("Exception occurred when validating flight plan in ICAO FPL.", ex);
            }

            // IsBusy is cleared before the dialog is posted. BeginInvoke returns at once, so the
            // worker completes without waiting for the user to close the message box.
            this.IsBusy = false;

            if (isValid)
            {
                // The message box is a window, so it has to be created and shown on the UI thread
                // through the dispatcher. ShowDialog is modal there until the user dismisses it.
                DispatcherHelper.UIDispatcher.BeginInvoke(new Action(() =>
                {
                    var messageBox = new ASMessageBox();
                    messageBox.ContentIcon = this.m_bigValidationSuccessIcon;
                    messageBox.Icon = m_smallValidationSuccessIcon;
                    messageBox.Header = header;
                    messageBox.Message = msg;
                    messageBox.ShowDialog();
                }));
            }
            else
            {
                // This branch covers both a failed validation and an exception. The two cases
                // differ only in the header and message chosen above.
                DispatcherHelper.UIDispatcher.BeginInvoke(new Action(() =>
                {
                    var messageBox = new ASMessageBox();
                    messageBox.ContentIcon = this.m_bigValidationFailureIcon;
                    messageBox.Icon = m_smallValidationFailureIcon;
                    messageBox.Header = header;
                    messageBox.Message = msg;
                    messageBox.ShowDialog();
                }));
            }
        }

        private void InitializeSelectors( )
        {
            // All four pop-up panels start hidden. Other code must set them to Visible to show the
            // equipment selectors, the other-information selector or the route window.
            this.equipSelectorVisibility_A = Visibility.Hidden;
            this.equipSelectorVisibility_B = Visibility.Hidden;
            this.otherInfoSelectorVisibility = Visibility.Hidden;
            this.routeWindowVisibility = Visibility.Hidden;

            // These are the Item 10a equipment codes. CodeOrder runs from 1 to 42 in the same
            // order as the list, so sorting by CodeOrder keeps this order. Code P4 through P9 are
            // placeholders that share the same description.
            Equipments_A = new ObservableCollection<ASEquipSelectorItem>( )
            {
                new ASEquipSelectorItem() { Code = "S", Description = "VHF RTF, VOR and ILS", CodeOrder = 1  },
                new ASEquipSelectorItem() { Code = "A", Description = "GBAS landing system", CodeOrder = 2  },
                new ASEquipSelectorItem() { Code = "B", Description = "LPV (APV with SBAS)", CodeOrder = 3  },
                new ASEquipSelectorItem() { Code = "C", Description = "LORANC", CodeOrder = 4  },
                new ASEquipSelectorItem() { Code = "D", Description = "DME", CodeOrder = 5  },
                new ASEquipSelectorItem() { Code = "E1", Description = "FMC WPR ACARS", CodeOrder = 6  },
                new ASEquipSelectorItem() { Code = "E2", Description = "D-FIS ACARS", CodeOrder = 7  },
                new ASEquipSelectorItem() { Code = "E3", Description = "PDC ACARS", CodeOrder = 8  },
                new ASEquipSelectorItem() { Code = "F", Description = "ADF", CodeOrder = 9  },
                new ASEquipSelectorItem() { Code = "G", Description = "GNSS", CodeOrder = 10  },
                new ASEquipSelectorItem() { Code = "H", Description = "HT RTF", CodeOrder = 11  },
                new ASEquipSelectorItem() { Code = "I", Description = "Internal Navigation", CodeOrder = 12  },
                new ASEquipSelectorItem() { Code = "J1", Description = "CPDLC ATN VDL Mode 2", CodeOrder = 13 },
                new ASEquipSelectorItem() { Code = "J2", Description = "CPDLC FANS 1/A HFDL", CodeOrder = 14 },
                new ASEquipSelectorItem() { Code = "J3", Description = "CPDLC FANS 1/A VDL Mode A", CodeOrder = 15 },
                new ASEquipSelectorItem() { Code = "J4", Description = "CPDLC FANS 1/A VDL Mode 2", CodeOrder = 16 },
                new ASEquipSelectorItem() { Code = "J5", Description = "CPDLC FANS 1/A SATCOM (INMARSAT)", CodeOrder = 17 },
                new ASEquipSelectorItem() { Code = "J6", Description = "CPDLC FANS 1/A SATCOM (MTRSAT)", CodeOrder = 18 },
                new ASEquipSelectorItem() { Code = "J7", Description = "CPDLC FANS 1/A SATCOM (Iridium)", CodeOrder = 19 },
                new ASEquipSelectorItem() { Code = "K", Description = "MLS", CodeOrder = 20 },
                new ASEquipSelectorItem() { Code = "L", Description = "ILS", CodeOrder = 21 },
                new ASEquipSelectorItem() { Code = "M1", Description = "ATC RTF SATCOM (INMARSAT)", CodeOrder = 22 },
                new ASEquipSelectorItem() { Code = "M2", Description = "ATC RTF (MTSAT)", CodeOrder = 23 },
                new ASEquipSelectorItem() { Code = "M3", Description = "ATC RTF (Iridium)", CodeOrder = 24 },
                new ASEquipSelectorItem() { Code = "O", Description = "VOR", CodeOrder = 25 },
                new ASEquipSelectorItem() { Code = "P1", Description = "CPDLC RCP 400", CodeOrder = 26 },
                new ASEquipSelectorItem() { Code = "P2", Description = "CPDLC RCP 240", CodeOrder = 27 },
                new ASEquipSelectorItem() { Code = "P3", Description = "SATVOISE RCP 400", CodeOrder = 28 },
                new ASEquipSelectorItem() { Code = "P4", Description = "Reserved for RCP", CodeOrder = 29 },
                new ASEquipSelectorItem() { Code = "P5", Description = "Reserved for RCP", CodeOrder = 30 },
                new ASEquipSelectorItem() { Code = "P6", Description = "Reserved for RCP", CodeOrder = 31 },
                new ASEquipSelectorItem() { Code = "P7", Description = "Reserved for RCP", CodeOrder = 32 },
                new ASEquipSelectorItem() { Code = "P8", Description = "Reserved for RCP", CodeOrder = 33 },
                new ASEquipSelectorItem() { Code = "P9", Description = "Reserved for RCP", CodeOrder = 34 },
                new ASEquipSelectorItem() { Code = "R", Description = "PBN Approved", CodeOrder = 35 },
                new ASEquipSelectorItem() { Code = "T", Description = "TACAN", CodeOrder = 36 },
                new ASEquipSelectorItem() { Code = "U", Description = "UHF RTF", CodeOrder = 37 },
                new ASEquipSelectorItem() { Code = "V", Description = "VHF RTF", CodeOrder = 38 },
                new ASEquipSelectorItem() { Code = "W", Description = "RVSM Approved", CodeOrder = 39 },
                new ASEquipSelectorItem() { Code = "X", Description = "MNPS Approved", CodeOrder = 40 },
                new ASEquipSelectorItem() { Code = "Y", Description = "VHF with 8.33 channel spacing capability", CodeOrder = 41 },
                new ASEquipSelectorItem() { Code = "Z", Description = "Other equipment carried", CodeOrder = 42 }
            };

            // These are the Item 10b surveillance codes, numbered 1 to 17 by CodeOrder in list
            // order. Mode A/C codes come first, then Mode S, then the ADS-B and ADS-C codes.
            Equipments_B = new ObservableCollection<ASEquipSelectorItem>( )
            {
                new ASEquipSelectorItem() { Code = "A", Description = "Mode A transponder - 4 digits (4096 codes).", CodeOrder = 1  },
                new ASEquipSelectorItem() { Code = "C", Description = "Mode C transponder - Mode A and Mode C.", CodeOrder = 2  },
                new ASEquipSelectorItem() { Code = "E", Description = "Mode S transponder with aircraft ID, pressure altitude and extended squitter (ADS-B) capability.", CodeOrder = 3  },
                new ASEquipSelectorItem() { Code = "H", Description = "Mode S transponder with aircraft ID, pressure altitude and enhanced surveillance capability.", CodeOrder = 4  },
                new ASEquipSelectorItem() { Code = "I", Description = "Mode S transponder with aircraft ID, but no pressure altitude capability.", CodeOrder = 5  },
                new ASEquipSelectorItem() { Code = "L", Description = "Mode S with aircraft ID, pressure altitude, extended squitter (ADS-B) and enhanced surveillance capability.", CodeOrder = 6  },
                new ASEquipSelectorItem() { Code = "P", Description = "Mode S transponder with pressure altitude but no aircraft ID capability.", CodeOrder = 7  },
                new ASEquipSelectorItem() { Code = "S", Description = "Mode S transponder including both pressure altitude and aircraft ID capability.", CodeOrder = 8  },
                new ASEquipSelectorItem() { Code = "X", Description = "Mode S transponder with neither aircraft ID nor pressure altitude capability.", CodeOrder = 9  },
                new ASEquipSelectorItem() { Code = "B1", Description = "ADS-B with dedicated 1090 MHz ADS-B 'out' capability.", CodeOrder = 10 },
                new ASEquipSelectorItem() { Code = "B2", Description = "ADS-B with dedicated 1090 MHz ADS-B 'out' and 'in' capability.", CodeOrder = 11 },
                new ASEquipSelectorItem() { Code = "U1", Description = "ADS-B 'out' capability using UAT.", CodeOrder = 12 },
                new ASEquipSelectorItem() { Code = "U2", Description = "ADS-B 'out' and 'in' capability using UAT.", CodeOrder = 13 },
                new ASEquipSelectorItem() { Code = "V1", Description = "ADS-B 'out' capability using VDL Mode 4.", CodeOrder = 14 },
                new ASEquipSelectorItem() { Code = "V2", Description = "ADS-B 'out' and 'in' capability using VDL Mode 4.", CodeOrder = 15 },
                new ASEquipSelectorItem() { Code = "D1", Description = "ADS-C with FANS 1/A capabilities.", CodeOrder = 16 },
                new ASEquipSelectorItem() { Code = "G1", Description = "ADS-C with ATN capabilities.", CodeOrder = 17 }
            };

            // The code "ZZZZ" stands for an airport entered by the user. Departure, destination
            // and alternate each get their own EPoint and EUserAirport, so editing one does not
            // change the others. The numeric and flag arguments are the same for all three.
            EPoint otherDepZZZZPoint = new EPoint( 1, 1, 1, "", "", "ZZZZ", "", "", "", "USER DEFINED DEP" );
            this.m_otherDepAirport = new EUserAirport( otherDepZZZZPoint, false, "", AirportTypeEnum.Unknown,"0",false,"" );

            EPoint otherDestZZZZPoint = new EPoint( 1, 1, 1, "", "", "ZZZZ", "", "", "", "USER DEFINED DEST" );
            this.m_otherDestAirport = new EUserAirport( otherDestZZZZPoint, false, "", AirportTypeEnum.Unknown, "0", false, "" );

            EPoint otherAltnZZZZPoint = new EPoint( 1, 1, 1, "", "", "ZZZZ", "", "", "", "USER DEFINED ALTN" );
            this.m_otherAltnAirport = new EUserAirport( otherAltnZZZZPoint, false, "", AirportTypeEnum.Unknown, "0", false, "" );

            // The three airport items are kept in fields and also placed in OtherInfoItems. The
            // same instances are reachable both ways, so changes through either path are seen by
            // both. Their ItemOrder values, 7, 8 and 19, fit them between SUR (6) and DOF (9), and
            // between PER (18) and RALT (20).
            this.m_OtherDepAirportItem = new ASOtherAirportItem() { ItemIndicator = "DEP", Tooltip = "Name and location of departure airport if ZZZZ in Item 13", Length = 50, ItemOrder = 7, OtherAirport = m_otherDepAirport };
            this.m_OtherDestAirportItem = new ASOtherAirportItem() { ItemIndicator = "DEST", Tooltip = "Name and location of destination airport if ZZZZ in Item 16", Length = 50, ItemOrder = 8, OtherAirport = m_otherDestAirport };
            this.m_OtherAltnAirportItem = new ASOtherAirportItem() { ItemIndicator = "ALTN", Tooltip = "Destination alternate if ZZZZ in Item 16", Length = 100, ItemOrder = 19, OtherAirport = m_otherAltnAirport };

            // These are the Item 18 indicators. ItemOrder runs without gaps from 1 to 22 across
            // this list, including the three airport items. A new indicator needs an ItemOrder
            // that keeps this sequence and does not clash with RMK's 23.
            OtherInfoItems = new ObservableCollection<ASOtherInfoItem>( ) { 
                new ASOtherInfoItem() { ItemIndicator = "STS", Tooltip = "Special handling information", Length = 99, ItemOrder = 1 },
                new ASOtherInfoItem() { ItemIndicator = "PBN", Tooltip = "Performance Based Navigation", Length = 16, ItemOrder =2 },
                new ASOtherInfoItem() { ItemIndicator = "NAV", Tooltip = "Navigation equipment", Length =50 , ItemOrder = 3} ,
                new ASOtherInfoItem() { ItemIndicator = "COM", Tooltip = "Communication applications or capabilities", Length = 50, ItemOrder = 4 },
                new ASOtherInfoItem() { ItemIndicator = "DAT", Tooltip = "Data applications and capabilities", Length = 50, ItemOrder = 5 },
                new ASOtherInfoItem() { ItemIndicator = "SUR", Tooltip = "Surveillance applications and capabilities", Length = 50, ItemOrder = 6 },               
                m_OtherDepAirportItem,
                m_OtherDestAirportItem,
                new ASOtherInfoItem() { ItemIndicator = "DOF", Tooltip = "Date of flight departure", Length = 6, ItemOrder = 9 },
                new ASOtherInfoItem() { ItemIndicator = "REG", Tooltip = "Nationality or common mark and registration", Length = 50, ItemOrder = 10 },
                new ASOtherInfoItem() { ItemIndicator = "EET", Tooltip = "Significant points or FIR boundary designators and accumulated estimated elapsed times", Length = 50, ItemOrder = 11 },
                new ASOtherInfoItem() { ItemIndicator = "SEL", Tooltip = "Special Code, for aircraft so equipped", Length = 50, ItemOrder = 12 },
                new ASOtherInfoItem() { ItemIndicator = "TYP", Tooltip = "Type(s) of aircraft if ZZZZ in Item 9", Length = 60, ItemOrder = 13 },
                new ASOtherInfoItem() { ItemIndicator = "CODE", Tooltip = "Aircraft address", Length = 50, ItemOrder = 14 },
                new ASOtherInfoItem() { ItemIndicator = "DLE", Tooltip = "Enroute delay or holding", Length = 50, ItemOrder = 15 },
                new ASOtherInfoItem() { ItemIndicator = "OPR", Tooltip = "ICAO designator or name of the aircraft operating agency", Length = 50, ItemOrder = 16 },
                new ASOtherInfoItem() { ItemIndicator = "ORGN", Tooltip = "Originator's 8 letter AFTN address", Length = 30, ItemOrder = 17 },
                new ASOtherInfoItem() { ItemIndicator = "PER", Tooltip = "Aircraft performance data", Length = 1, ItemOrder = 18 },
                m_OtherAltnAirportItem,
                new ASOtherInfoItem() { ItemIndicator = "RALT", Tooltip = "Enroute alternate", Length = 100, ItemOrder = 20 },
                new ASOtherInfoItem() { ItemIndicator = "TALT", Tooltip = "Takeoff alternate", Length = 100, ItemOrder = 21 },                
                new ASOtherInfoItem() { ItemIndicator = "RIF", Tooltip = "Reclear information", Length = 50, ItemOrder = 22 }
            };

            // RMK is kept in its own collection of the larger item type, with a Length of 300. Its
            // ItemOrder of 23 continues the numbering of OtherInfoItems, so it sorts after RIF.
            BigOtherInfoItems = new ObservableCollection<ASOtherInfoBigItem>()
            {
                new ASOtherInfoBigItem() { ItemIndicator = "RMK", Tooltip = "Remarks", Length = 300, ItemOrder = 23 }
            };
        }

        #region Ribbon Methods

        /// <summary>
        /// Initializes the ribbon.
        /// </summary>
        private void InitializeRibbon()
        {
            // The same header text is used for both the ribbon page and the contextual group that
            // holds it.
            string header = "ICAO Flight Planning";

            var flightPlanPage = new ARibbonPage( header, true );

            var dispatchGroup = new ARibbonGroup( "Dispatch" );
            // The send button takes its command from m_DispatchViewModel, so that view model must
            // exist before the ribbon is built. The other two buttons use this view model's copy
            // and validate command fields, which must also be set by then.
            dispatchGroup.Items.Add( new ARibbonBigButtonItem( RibbonStringResources.Ribbon_FlightPlanPage_DispatchGroup_SendToAmexsyItem, m_DispatchViewModel.SendToAmexsyCommand, @"Send-To-Amexsy.png" ) );
            dispatchGroup.Items.Add( new ARibbonBigButtonItem( "Copy Short ATC", this.m_CopyShortATCCommand, @"Copy Short ATC.png" ) );
            dispatchGroup.Items.Add( new ARibbonBigButtonItem( "Validate Flight", this.m_ValidateFlightCommand, @"Validate Flight.png" ) );

            flightPlanPage.Groups.Add( dispatchGroup );

            // Both bindings are two-way with this view model as their Source. Toggling a check box
            // writes back to IsAutoValidationChecked or IsAutoValNotificationsChecked.
            var isAutoValidationChecked = new Binding("IsAutoValidationChecked")
            {
                Mode = BindingMode.TwoWay,
                Source = this
            };

            var isAutoValNotificationsChecked = new Binding("IsAutoValNotificationsChecked")
            {
                Mode = BindingMode.TwoWay,
                Source = this
            };

            var settingsGroup = new ARibbonGroup("Options");
            // The third argument is an empty Binding for "Automatic Changes". For "Show Change
            // Warnings" it is the IsAutoValidationChecked binding, which ties that box to the
            // automatic-changes setting as well as to its own property.
            settingsGroup.Items.Add(new ASRibbonCheckBoxItem("Automatic Changes", isAutoValidationChecked, new Binding()));
            settingsGroup.Items.Add(new ASRibbonCheckBoxItem("Show Change Warnings", isAutoValNotificationsChecked, isAutoValidationChecked));
            flightPlanPage.Groups.Add(settingsGroup);

            // The contextual group is shown in light green under the same header. Keeping it in
            // m_MainGroup gives other code a handle to the exact instance added to the module's
            // ribbon content.
            var autoRouteGroup = new ASRibbonContextPageGroup { Header = header, ContextColor = System.Windows.Media.Colors.LightGreen };
            autoRouteGroup.Pages.Add( flightPlanPage );

            m_MainGroup = autoRouteGroup;
            this.Module.RibbonContent.Add( autoRouteGroup );
        }
        #endregion
        /// <summary>
        /// Copies the short ATC message of this flight to clipboard
        /// </summary>
        private void CopyShortATCToClipboard()
        {
            // The short ATC text is generated from m_FlightLog, not from m_FlightSpec. The
            // clipboard copy reflects the log as it stands now, and the alert shows that exact
            // text after a fixed introduction line.
            string shortATC = DTOFlightLogConverter.GenerateShortATC(this.m_FlightLog);
            Clipboard.SetDataObject(shortATC);
            var settings = new DialogParameters { Content = "The following short ATC text has been copied to the clip board:\n\n" + shortATC, Header = "Copy Short ATC to Clipboard" };
            RadWindow.Alert(settings);
        }
    }
}
