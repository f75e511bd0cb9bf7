/*
 * Lets a user prepare a flight log for upload to AMEXSY, choose the AFTN addresses it should be
 * filed to, and preview or open the flight log PDF. The constructor takes the flight log and
 * starts with an empty address collection. SendToAmexsyCommand opens the dispatch panel only when
 * CanDispatch finds the flight data complete. Addresses come in through CustomAFTN and
 * AddAFTNAddressCommand, or through the test-address commands. Each address's PropertyChanged
 * re-evaluates DispatchFlightToAmexsyCommand, which hands the flight log and the whole collection
 * to the upload controller and closes the panel. SelectedFlightRules writes the chosen rules back
 * into the flight log's ATC data.
 */
using System;
using System.ComponentModel;
using System.Configuration;
using System.Linq;
using System.Windows;
using SelnoTix.Controller.FlightDataController.AmexsyUpload;
using SelnoTix.Domain.ASFlight.Entity.FlightAFTNAddresses;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification;
using SelnoTix.Domain.ASFlight.Entity.FlightSpecification.FlightRules;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.FlightPlanningViewBaseClasses.Utility;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.PDFViewer.TelerikPdfViewer;
using SelnoTix.UIUtilities.Preview_Control;
using SelnoTix.Utility.ASAviationCodes.ICAO;
using SelnoTix.Utility.ASErrorHandling;
using CErrorController;
using GalaSoft.MvvmLight.Command;
using FlightLogData = SelnoTix.Domain.ServiceInterfaces.Entity.EDTOFlightLog;

namespace SelnoTix.Applications.ICAOFlightPlanningLite.ViewModels
{
    /// <summary>
    /// Its commands are created lazily in their getters, so the first read of a command property
    /// builds it and later reads return the same instance.
    /// </summary>
    public class DispatchViewModel : ASViewModelBase, IPreviewEnabledViewModel
    {
        private static readonly ASLog s_Log = ASLogManager.Instance.GetLogger( typeof( DispatchViewModel ));

        private RelayCommand m_AddAFTNAddressCommand;
        private RelayCommand m_SendToTestCommand;
        private RelayCommand m_SendToAmexsyCommand;
        private RelayCommand m_CancelAmexsyUploadCommand;
        private bool m_ShowAmexsyDispatch = false;
        private FlightRulesType m_FlightRuleType;
        private RelayCommand m_DispatchFlightToAmexsyCommand;
        private AFTNAddressesCollection m_AFTNAddresses;
        private string m_PDFFlightLogPath;
        /// <summary>
        /// Guaranteed non-null by the constructor, and it is readonly, so every check and upload
        /// works on the same flight log object.
        /// </summary>
        private readonly FlightLogData m_FlightLog;
        private string m_CustomAFTN;
        private ASPreviewItem m_FlightlogPreviewItem;

        public DispatchViewModel( FlightLogData flightLog )
        {
            if ( flightLog == null )
                throw new ArgumentNullException();

            // The collection must exist before the next line, because reading
            // DispatchFlightToAmexsyCommand creates the command, and its can-execute check reads
            // AFTNAddresses.
            m_AFTNAddresses = new AFTNAddressesCollection();
            m_FlightLog = flightLog;
            // An empty collection has no address marked for filing, so the dispatch command starts
            // out disabled.
            DispatchFlightToAmexsyCommand.RaiseCanExecuteChanged(); 
        }

        /*************************************************/
        /* COMMANDS                                      */
        /************************************************/
        #region Commands

        public RelayCommand SendToAmexsyCommand
        {
            get
            {
                if ( m_SendToAmexsyCommand == null )
                    m_SendToAmexsyCommand = new RelayCommand( () =>
                {
                    ShowAmexsyDispatch = true;
                    // The setting must be exactly the string "true". Any other value, or a missing
                    // key, skips the test addresses.
                    if ( ConfigurationManager.AppSettings["ppsDebug"] == "true" )
                        InsertTestAddresses();
                },
                    () => CanDispatch() );

                return m_SendToAmexsyCommand;
            }
        }

        public RelayCommand SendToTestCommand
        {
            get
            {
                if ( m_SendToTestCommand == null )
                    m_SendToTestCommand = new RelayCommand(() =>
                    {
                        InsertTestAddresses(); 
                    },
                    () => CanAddTestAddress());
                 
                return m_SendToTestCommand;
            }
        }

        private void InsertTestAddresses()
        {
            // Unmark all addresses for sending except TestAFTN and insert TestAFTN
            foreach( var aftn in AFTNAddresses.OfType<EAFTNAddress>() )
            {
                // An existing test-address entry is marked for filing and every other address is
                // unmarked, so a dispatch reaches only the test address.
                aftn.ShouldFileTo = aftn.Code == "EUCHZMFV";
            }

            // The test address is added only once. If it is already present, the loop above has
            // already marked it for filing.
            if ( !AFTNAddresses.Any( a => a.Code == "EUCHZMFV" ) )
            {
                var aftn = new EAFTNAddress( "EUCHZMFV" );
                aftn.ShouldFileTo = true;
                // Subscribing here lets toggling ShouldFileTo on this entry re-evaluate the
                // dispatch command.
                aftn.PropertyChanged += aftnAddress_PropertyChanged;
                AFTNAddresses.Add( aftn );
            }

            // Now that the test address exists, this re-query disables SendToTestCommand.
            SendToTestCommand.RaiseCanExecuteChanged();
            DispatchFlightToAmexsyCommand.RaiseCanExecuteChanged();
        }

        private bool CanAddTestAddress()
        {
            // Whether this matches the test address depends on how EAFTNAddress defines equality.
            // The command is enabled only while that check finds no match.
            return AFTNAddresses != null && !AFTNAddresses.Contains( new EAFTNAddress( "EUCHZMFV" )); 
        }

        public RelayCommand AddAFTNAddressCommand
        {
            get
            {
                if ( m_AddAFTNAddressCommand == null )
                    m_AddAFTNAddressCommand = new RelayCommand(() =>
                    {
                        AddAFTNAddresses( CustomAFTN );
                    },
                    () => IsAFTNInputValid(CustomAFTN) );

                return m_AddAFTNAddressCommand;
            }
        }

        /// <summary>
        /// Used as the can-execute check of AddAFTNAddressCommand, so the add button is enabled
        /// only when this returns true.
        /// </summary>
        private bool IsAFTNInputValid(string str)
        {
            if( string.IsNullOrWhiteSpace( str ))
                return false;

            // The input is split on single spaces, and every piece must pass the ICAO AFTN check.
            // One bad piece disables the command for the whole line.
            return str.Split( ' ' ).All( aftn => ICAOAFTNAddress.VerifyICAOAFTNAddress( aftn ));
        }

        public string CustomAFTN
        {
            get { return m_CustomAFTN; }
            set
            {
                m_CustomAFTN = value;
                RaisePropertyChanged( () => CustomAFTN );
                // The add command's enabled state depends on this text, so it is re-queried on
                // every edit.
                AddAFTNAddressCommand.RaiseCanExecuteChanged();
            }
        }

        private void AddAFTNAddresses( string aftnAddresses )
        {
            // The split array is taken before the loop, so clearing CustomAFTN inside
            // AddAFTNAddress does not change which addresses are added.
            foreach( string aftn in aftnAddresses.Split( ' ' ))
                AddAFTNAddress( aftn );

            // One re-query after the whole batch is enough, because a newly added address is not
            // marked for filing by this path.
            DispatchFlightToAmexsyCommand.RaiseCanExecuteChanged();
        }

        private void AddAFTNAddress( string aftnAddress )
        {
            // If the added address is a simple ICAO AFTN address just add it
            if ( ICAOAFTNAddress.VerifyICAOAFTNAddress( aftnAddress ))
            {
                var aftn = new EAFTNAddress( aftnAddress );
                aftn.PropertyChanged += aftnAddress_PropertyChanged;
                // No duplicate check happens here, so entering the same address twice adds it
                // twice.
                AFTNAddresses.Add( aftn );
                
                // clear custom field
                CustomAFTN = "";
            }
            else
                throw new InvalidOperationException( "Not valid AFTN address" );
        }

        /// <summary>
        /// Shared handler for every address entry. Any property change on an entry re-evaluates
        /// whether dispatch is allowed.
        /// </summary>
        private void aftnAddress_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            DispatchFlightToAmexsyCommand.RaiseCanExecuteChanged();
        }

        public RelayCommand CancelAmexsyUploadCommand
        {
            get
            {
                if ( m_CancelAmexsyUploadCommand == null )
                    m_CancelAmexsyUploadCommand = new RelayCommand(() =>
                    {
                        // Only hides the panel. The addresses and their filing marks are kept for
                        // the next time it opens.
                        ShowAmexsyDispatch = false;
                    });

                return m_CancelAmexsyUploadCommand;
            }
        }

        public RelayCommand DispatchFlightToAmexsyCommand
        {
            get
            {
                if( m_DispatchFlightToAmexsyCommand == null )
                    m_DispatchFlightToAmexsyCommand = new RelayCommand(() => 
                    {
                        DispatchFlightToAmexsy();
                    },
                    () => CanSendToAMEXSY() );

                return m_DispatchFlightToAmexsyCommand;
            }
        }
        #endregion // Commands

        /*********************************************/
        /* Properties                                */
        /********************************************/
        #region Properties

        public bool ShowAmexsyDispatch
        {
            get { return m_ShowAmexsyDispatch; }
            set
            {
                m_ShowAmexsyDispatch = value;
                RaisePropertyChanged( () => ShowAmexsyDispatch );
            }
        }

        public AFTNAddressesCollection AFTNAddresses
        {
            get { return m_AFTNAddresses; }
            set 
            { 
                // Items already in the new collection are subscribed below, so their filing
                // toggles update the dispatch command just like addresses added later.
                m_AFTNAddresses = value;

                // Register to PropertyChanged event
                if ( m_AFTNAddresses != null )
                {
                    foreach( var aftn in m_AFTNAddresses )
                    {
                        // Each element must be an EAFTNAddress, or this cast throws.
                        var uiAftn = (EAFTNAddress) aftn;
                        uiAftn.PropertyChanged += aftnAddress_PropertyChanged;
                    }
                }

                RaisePropertyChanged( () => AFTNAddresses ); 
            }
        }

        public string PDFFlightLogPath
        {
            get { return m_PDFFlightLogPath; }
            set { m_PDFFlightLogPath = value; RaisePropertyChanged( () => PDFFlightLogPath ); }
        }

        public FlightRulesType SelectedFlightRules
        {
            get { return m_FlightRuleType; }
            set
            {
                m_FlightRuleType = value;

                // The value is written into the flight log only when this whole object chain is
                // non-null. Otherwise only the local field changes, and the property still raises
                // its change notification.
                if (m_FlightLog != null && m_FlightLog.FlightSpecification != null && m_FlightLog.FlightSpecification.Aircraft != null && m_FlightLog.FlightSpecification.Aircraft.AircraftATCInfo != null
                    && m_FlightLog.FlightSpecification.ATCData != null )
                {
                    m_FlightLog.FlightSpecification.ATCData.FlightRules = ToATCFlightRules( value );
                }

                RaisePropertyChanged( () => SelectedFlightRules );
            }
        }

        /// <summary>
        /// Maps the view's flight-rules enum to the ATC one case by case. Any value outside the
        /// four listed cases falls back to IFR.
        /// </summary>
        private EDTOATCFlightRules ToATCFlightRules( FlightRulesType flightRules )
        {
            switch( flightRules )
            {
                case FlightRulesType.IFR:
                    return EDTOATCFlightRules.IFR;
                case FlightRulesType.VFR:
                    return EDTOATCFlightRules.VFR;
                case FlightRulesType.SVFR:
                    return EDTOATCFlightRules.SVFR;
                case FlightRulesType.DVFR:
                    return EDTOATCFlightRules.DVFR;
            }

            return EDTOATCFlightRules.IFR;
        }

        /// <summary>
        /// Maps back the other way, again falling back to IFR for any unlisted value.
        /// </summary>
        private FlightRulesType FromATCFlightRules( EDTOATCFlightRules flightRules )
        {
            switch (flightRules)
            {
                case EDTOATCFlightRules.IFR:
                    return FlightRulesType.IFR;
                case EDTOATCFlightRules.VFR:
                    return FlightRulesType.VFR;
                case EDTOATCFlightRules.SVFR:
                    return FlightRulesType.SVFR;
                case EDTOATCFlightRules.DVFR:
                    return FlightRulesType.DVFR;
            }

            return FlightRulesType.IFR; 
        }

        #endregion

        /// <summary>
        /// Checks if the flight data has enough information to be dispatched.
        /// </summary>
        /// <returns></returns>
        private bool IsFlightValid()
        {
            // Missing data counts as not dispatchable rather than raising an error.
            if ( m_FlightLog == null || m_FlightLog.FlightSpecification == null )
                return false;
            
            // No FLTNumber or FLTNumber is to long 
            if (string.IsNullOrWhiteSpace(m_FlightLog.FlightSpecification.FLTNumber) || m_FlightLog.FlightSpecification.FLTNumber.Length > 7 || !ValidateFLTNumberCharacters(m_FlightLog.FlightSpecification.FLTNumber))
                return false;

            // No aircraft registration and typedesignator
            if (m_FlightLog.FlightSpecification.Aircraft == null || string.IsNullOrWhiteSpace(m_FlightLog.FlightSpecification.Aircraft.AircraftTailNumber)
                || string.IsNullOrWhiteSpace(m_FlightLog.FlightSpecification.Aircraft.AircraftTypeSpecification.AircraftType.AircraftICAOId) || m_FlightLog.FlightSpecification.Aircraft.TrueAirSpeed == null || m_FlightLog.FlightSpecification.Aircraft.TrueAirSpeed.Value <= 0.0 )
                return false;

            // No Departureairfield or destinationairfield
            if (m_FlightLog.FlightSpecification.DepartureAirport == null || string.IsNullOrWhiteSpace(m_FlightLog.FlightSpecification.DepartureAirport.Identifier))
                return false;

            if (m_FlightLog.FlightSpecification.DestinationAirport == null || string.IsNullOrWhiteSpace(m_FlightLog.FlightSpecification.DestinationAirport.Identifier))
                return false;

            // Flightlevel is not set
            if (m_FlightLog.FlightSpecification.Flightlevel <= 0 || m_FlightLog.FlightSpecification.Flightlevel > 999 )
                return false; 

            return true; 
        }

        private bool ValidateFLTNumberCharacters( string fltNumberAndModifier )
        {
            // Upper-casing first lets lower-case letters pass the upper-case range check below.
            var chars = fltNumberAndModifier.ToUpper().ToCharArray();

            foreach( var ch in chars )
            {
                // ASCII digits are 48 - 57 and upper case letters are 65 - 90
                if (ch < 0x30 || ch > 0x5A || (ch > 0x39 && ch < 0x41 )) 
                    return false;
            }
            
            return true;
        }

        /// <summary>
        /// Verifies that the flight an be dispatched.
        /// </summary>
        /// <returns>true if flight can be dispatched, otherwise false.</returns>
        public bool CanDispatch()
        {
            // ATCData and its supplementary info are checked first because the pilot-in-command
            // check below reads through them.
            if (m_FlightLog == null || m_FlightLog.FlightSpecification == null || m_FlightLog.FlightSpecification.ATCData == null || m_FlightLog.FlightSpecification.ATCData.ATCSupplementaryInfo == null)
                return false;

            // Check for general flight data requirements (registration, typedesignator, flightnumber)
            var isFlightValid = IsFlightValid();

            // Check of route requirements are vali
            var validRoute = m_FlightLog.FlightSpecification.FlightRoute != null && ! string.IsNullOrWhiteSpace(m_FlightLog.FlightSpecification.FlightRoute.ATCRoute);

            // Check that the pilot-in-command is set
            var validPilotInCommand = !string.IsNullOrWhiteSpace(m_FlightLog.FlightSpecification.ATCData.ATCSupplementaryInfo.PilotInComand);

            // Used as the can-execute check of SendToAmexsyCommand, so all three conditions must
            // hold before the dispatch panel can open.
            return isFlightValid && validPilotInCommand && validRoute;
        }

        private bool CanSendToAMEXSY()
        {
            // Returns true only when at least one address is marked for filing. An empty or null
            // collection returns false.
            if ( AFTNAddresses != null && AFTNAddresses.Count() > 0 )
            {
                return AFTNAddresses.Where( e => ( e as EAFTNAddress ).ShouldFileTo).Count() > 0;
            }
            
            return false;
        }

        private void DispatchFlightToAmexsy()
        {
            // The wait cursor lasts for the whole upload and is disposed on both the success and
            // the failure paths.
            using ( new WindowWaitCursor() )
            {
                try
                {
                    // UploadFlightToAMEXSY catches its own upload errors, so the panel also closes
                    // after a failed upload. The panel stays open only when an exception escapes
                    // it, for example while the controller is being created.
                    UploadFlightToAMEXSY();
                    ShowAmexsyDispatch = false;
                }
                catch( Exception exp )
                {
                    string errorMsg = "Could not upload the flight to AMEXSY due to an unknown error";

                    // Logged as critical and shown to the user as an error. The exception is not
                    // rethrown.
                    s_Log.CriticalError(errorMsg, exp);
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, errorMsg, null); 
                }
            }
        }

        public void OpenFlightLogInExternalPDFReader()
        {
            try
            {
                // Any exception while starting the process is logged and shown as a warning
                // instead of propagating to the caller.
                System.Diagnostics.Process.Start(PDFFlightLogPath);
            }
            catch (Exception ex)
            {
                var errorMsg = "Unable to open external PDF reader" ;
                s_Log.CriticalError(errorMsg, ex);
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Warning, errorMsg, null); 
            }
        }

        #region AMEXSY upload

        private void UploadFlightToAMEXSY()
        {
            // A new controller and uploader are created for each upload, so no upload state
            // carries over between dispatches.
            CAmexsyUploadController amexsyController = new CAmexsyUploadController(new AMEXSYUploader());
            try
            {
                // The full address collection is passed, including addresses not marked for
                // filing.
                AMEXSYUploadFlightResult uploadResult = amexsyController.UploadToAmexsy(m_FlightLog, AFTNAddresses);

                if (uploadResult.Result == CBUploadResult.Success)
                {
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Information, "The flight has successfully been uploaded to AMEXSY.", null); 
                }
                else
                {
                    // A non-success result is shown to the user as an error but logged only as a
                    // warning, with the uploader's message appended.
                    var msg = $"An error occurred during upload to AMEXSY.\r\n{uploadResult.ResultMessage}";
                    CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, msg, null );
                    s_Log.Warning(msg);
                }
            }
            catch( Exception exp )
            {
                // The user sees a generic message, while the log records the exception's message.
                CInfoErrorController.Instance.SendMessage(CInfoErrorController.ErrorLevel.Error, "An error occurred during upload to AMEXSY.", null); 
                s_Log.Warning($"An error occurred during upload to AMEXSY.\r\n{exp.Message}");
            }
        }
        #endregion


        #region IPreviewEnabledViewModel

        public ASPreviewItem PreviewItem
        {
            get
            {
                // Created once and reused. Its delegate builds a new viewer each time the preview
                // asks for content.
                if (m_FlightlogPreviewItem == null)
                    m_FlightlogPreviewItem = new ASPreviewItem()
                    {
                        Header = "Flightlog",
                        GenerateUIElement = new Func<UIElement>(createFlightLogPreviewCOntent)                    
                    };

                return m_FlightlogPreviewItem; 
            }
        }

        private UIElement createFlightLogPreviewCOntent( )
        {
            // With this view model as DataContext, the binding below keeps the viewer's file path
            // in step with PDFFlightLogPath, which raises a change notification on every set.
            var viewer = new Viewer() { DataContext = this };
            var binding = new System.Windows.Data.Binding() { Path = new System.Windows.PropertyPath("PDFFlightLogPath") };
            viewer.SetBinding(Viewer.PDFFilePathProperty, binding);

            return viewer; 
        }

        #endregion


        /// <summary>
        /// Auto-property with no change notification.
        /// </summary>
        public bool AutoRefreshPDF { get; set; }
    }
}
