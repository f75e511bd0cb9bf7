using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using System.ServiceModel;

using GalaSoft.MvvmLight;
using GalaSoft.MvvmLight.Command;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Controller.FlightDataController;

using SelnoTix.Domain.ASFlight.Entity.EnrouteTerrainAnalysis;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Domain.ASEnrouteTerrainAnalysis;

using static CErrorController.CInfoErrorController;


namespace SelnoTix.FlightPlanning.ViewModel
{
    /// <summary>
    /// Der DriftdownViewModel kapselt die strategische Logik der erweiterten Driftdown-Berechnung
    /// zwecks einer Anzeige im View
    /// </summary>
    public class DriftdownViewModel : ViewModelBase
    {
        //
        // Attribut 
        // 
        private CFlightDataController m_Controller = null;
        private bool m_WindowVisible = false;
        private List<string> _cbTypeProperty = null; //Die Variable wird benutzt um den Speicher für die Typbox in der Erweiterten Driftdown-Berechnung anzulegen
        private List<string> _cbDepressMandatoryProperty = null; //Die Variable wird benutzt um den Speicher für die Jettisonsbox in der Erweiterten Driftdown-Berechnung anzulegen
        private List<string> _cbMethodProperty = null;//Die Variable wird benutzt um den Speicher für die Methodebox in der Erweiterten Driftdown-Berechnung anzulegen
        private bool m_IsCalculating = false;
        private bool m_IsCalculatingSuccees = false;
        private RelayCommand m_ExecuteCommand = null;
        private RelayCommand m_CancelCommand = null;

        /// <summary>
        /// Kommando ausführen
        /// </summary>
        public RelayCommand ExecuteDriftdownCommand
        {
            get
            {
                if (m_ExecuteCommand == null)
                {
                    // Created once on first access, so every binding shares the same command
                    // instance.
                    m_ExecuteCommand = new RelayCommand(() => ExecuteDriftdown(), () => CanExecuteDriftdown());
                }
                return m_ExecuteCommand;
            }
        }

        /// <summary>
        /// Fenster schließen
        /// </summary>
        /// <returns></returns>
        public RelayCommand CancelDriftdownCommand
        {
            get
            {
                if (m_CancelCommand == null)
                {
                    // Created once on first access, so every binding shares the same command
                    // instance.
                    m_CancelCommand = new RelayCommand(() => CancelDriftdown(), () => CanCancelDriftdown());
                }
                return m_CancelCommand;
            }
        }

        /// <summary>
        /// Gibt an ob das Fenter sichtbar ist.
        /// </summary>
#pragma warning disable 1591
        public bool WindowVisible
        {
            get { return m_WindowVisible; }
            set
            {
                m_WindowVisible = value;
                RaisePropertyChanged(() => WindowVisible);
            }
        }
#pragma warning restore 1591

        /// <summary>
        /// Zugriff auf die Methodenliste für Typ im GUI.
        /// </summary>
#pragma warning disable 1591
        public List<string> ComboboxType
        {
            get
            {
                return _cbTypeProperty;
            }
            set
            {
                // This is a reference comparison, so assigning the same list instance raises no
                // change notification.
                if (_cbTypeProperty == value)
                {
                    return;
                }
                _cbTypeProperty = value;
                RaisePropertyChanged(() => ComboboxType);
            }
        }
#pragma warning restore 1591

        /// <summary>
        /// Zugriff auf die Methodenliste für Methoden im GUI.  
        /// </summary>
#pragma warning disable 1591
        public List<string> ComboboxMethod
        {
            get
            {
                return _cbMethodProperty;
            }
            set
            {
                // This is a reference comparison, so assigning the same list instance raises no
                // change notification.
                if (_cbMethodProperty == value)
                {
                    return;
                }
                _cbMethodProperty = value;
                RaisePropertyChanged(() => ComboboxMethod);
            }
        }
#pragma warning restore 1591

        /// <summary>
        /// Zugriff auf die Methodenliste für Jettison im GUI.
        /// </summary>
#pragma warning disable 1591
        public List<string> ComboboxDepressMandatory
        {
            get
            {
                return _cbDepressMandatoryProperty;
            }
            set
            {
                // This is a reference comparison, so assigning the same list instance raises no
                // change notification.
                if (_cbDepressMandatoryProperty == value)
                {
                    return;
                }
                _cbDepressMandatoryProperty = value;
                RaisePropertyChanged(() => ComboboxDepressMandatory);
            }
        }
#pragma warning restore 1591

        /// <summary>
        /// Zugriff gibt an ob echtzeit kalkuliert wird.
        /// </summary>
#pragma warning disable 1591
        public bool IsCalculating
        {
            get { return m_IsCalculating; }
            set
            {
                m_IsCalculating = value;
                RaisePropertyChanged(() => IsCalculating);
            }
        }
#pragma warning restore 1591

        /// <summary>
        /// Zugriff gibt an ob erfolgreich kalkuliert wurde.
        /// </summary>
#pragma warning disable 1591
        public bool IsCalculatedWithSuccees
        {
            get { return m_IsCalculatingSuccees; }
            set
            {
                m_IsCalculatingSuccees = value;
                RaisePropertyChanged(() => IsCalculatedWithSuccees);
            }
        }
#pragma warning restore 1591
        /// <summary>
        /// Zugriff auf den größten horizontalen Abstand zwischen den beiden cruise levels für die engine-inop-case-berechnung im GUI
        /// </summary>
#pragma warning disable 1591
        public int MaxAltDistEngineInop { get; set; }
#pragma warning restore 1591

        /// <summary>
        /// Zugriff auf den größten horizontalen Abstand zwischen den beiden cruise levels für die depressurisation-case-berechnung im GUI
        /// </summary>
#pragma warning disable 1591
        public int MaxAltDistDepress { get; set; }
#pragma warning restore 1591

        /// <summary>
        /// Null means nothing has been selected yet, and the matching getter then returns the first
        /// entry of a list.
        /// </summary>
        string _selectedType;
        string _selectedMethod;
        string _selectedDepressMandatory;

        /// <summary>
        /// Objekt zum schützen von Zugriffen auf die aktuelle liste (Zugriffe von diesem und einem anderen Thread)
        /// </summary>
        private Object m_DriftdownAirportsLockObject = new Object();

        /// <summary>
        /// Die ID der Error-Message, welche angezeigt wird.
        /// </summary>
        private Guid m_LastWarningMessageEnrouteTerrainAnalysis = Guid.Empty;

        /// <summary>
        /// One logger is shared by all instances of this view model.
        /// </summary>
        private static ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(DriftdownViewModel));

        //
        // Funktionen
        // 

        /// <summary>
        /// Konstruktor
        /// </summary>
        /// <param name="controller"></param>
        public DriftdownViewModel(CFlightDataController controller)
        {
            m_Controller = controller;
            // The backing field is set directly, so no change notification is raised during
            // construction.
            m_WindowVisible = false;


            // ComboBox Items initialisieren
            InitializeComboBoxItems();
        }

        /// <summary>
        /// Zugriff auf den ausgewählten Typ im GUI
        /// </summary>
#pragma warning disable 1591
        public string SelectedType
        {
            get
            {
                if (_selectedType == null)
                {
                    return ComboboxType[0];
                }

                return _selectedType;
            }

            set
            {
                _selectedType = value;
            }
        }
#pragma warning restore 1591

        /// <summary>
        /// Zugriff auf die ausgewählte methode im GUI
        /// </summary>
#pragma warning disable 1591
        public string SelectedMethod
        {
            get
            {
                if (_selectedMethod == null)
                {
                    // With no selection, the first list entry "Not set" is returned. The setter
                    // raises no change notification.
                    return ComboboxMethod[0];
                }

                return _selectedMethod;
            }

            set
            {
                _selectedMethod = value;
            }
        }
#pragma warning restore 1591

        /// <summary>
        /// Zugriff auf den ausgewählten Jettison im GUI
        /// </summary>
#pragma warning disable 1591
        public string SelectedDepressMandatory
        {
            get
            {
                if (_selectedDepressMandatory == null)
                {
                    // With no selection, the first list entry "Not set" is returned. The setter
                    // raises no change notification.
                    return ComboboxDepressMandatory[0];
                }

                return _selectedDepressMandatory;
            }

            set
            {
                _selectedDepressMandatory = value;
            }
        }
#pragma warning restore 1591

        /// <summary>
        /// Erweiterter Driftdown Berechnung - Launch View
        /// </summary>
        public async Task ShowDefaultDriftdown()
        {
            // The window is shown before the background work starts. It is hidden again by
            // ExecuteDriftdown or by the failure branch below.
            WindowVisible = true;

            // The analysis runs on a thread-pool thread so the window can show its progress state
            // while the service call blocks. Property changes raised inside this block come from
            // that thread.
            await Task.Run(() =>
            {
                // hide old message first
                if (m_LastWarningMessageEnrouteTerrainAnalysis != Guid.Empty)
                {
                    // Only one analysis notification is kept at a time. The previous one is
                    // withdrawn before a new run or failure message replaces the stored id.
                    CErrorController.CInfoErrorController.Instance.RemoveNotification(m_LastWarningMessageEnrouteTerrainAnalysis);
                    m_LastWarningMessageEnrouteTerrainAnalysis = Guid.Empty;
                }

                // This is false only while a calculation is already running. In that case no
                // second run starts and the user gets an error notification instead.
                if (CanExecuteDriftdown())
                {
                    ExecuteDriftdown();
                }
                else
                {

                    // These reset the window to its idle state, since ExecuteDriftdown is not
                    // called here and would not hide it.
                    WindowVisible = false;
                    IsCalculating = false;
                    IsCalculatedWithSuccees = false;

                    // send new
                    m_LastWarningMessageEnrouteTerrainAnalysis = CErrorController.CInfoErrorController.Instance.SendMessage(ErrorLevel.Error, "EnrouteTerrain analysis failed.\nCan not start analysis!", m_Controller?.FlightSpec?.UniqueId);
                }
            });
        }

        /// <summary>
        /// This only opens the window. The calculation starts later through
        /// ExecuteDriftdownCommand.
        /// </summary>
        public void ShowAdvancedDriftdown()
        {
            WindowVisible = true;
        }

        /// <summary>
        /// Methode zum ausführen. (Driftdown wird berechnen und in die Flight log geschrieben)
        /// </summary>
        public void ExecuteDriftdown()
        {
            try
            {
                //View anzeigen
                lock (m_DriftdownAirportsLockObject)
                {
                    if (m_IsCalculating)
                    {
                        return;
                    }
                    m_IsCalculating = true;
                }
                RaisePropertyChanged(() => IsCalculating);
                // The success flag is cleared before the call, so a result from an earlier run
                // cannot show as success for this one.
                IsCalculatedWithSuccees = false;
                EnrouteTerrainAnalysisResult result = null;

                // hide old message first
                if (m_LastWarningMessageEnrouteTerrainAnalysis != Guid.Empty)
                {
                    CErrorController.CInfoErrorController.Instance.RemoveNotification(m_LastWarningMessageEnrouteTerrainAnalysis);
                    m_LastWarningMessageEnrouteTerrainAnalysis = Guid.Empty;
                }

                try
                {
                    // If this throws, result stays null, and the finally block below still writes
                    // that null onto the flight specification. That replaces any earlier report.
                    result = new EnrouteTerrainAnalysisHandler().CalculateEnrouteTerrainAnalysis(m_Controller.FlightLog.Parrent as EFlightSpecification, m_Controller.FlightLog);

                    // parse result
                    if (result.State.Equals(EnrouteTerrainAnalysisResultStateTypes.Error))
                    {
                        // In the Error state the service's own error text is shown, and
                        // IsCalculatedWithSuccees stays false from the reset above.
                        m_LastWarningMessageEnrouteTerrainAnalysis = CErrorController.CInfoErrorController.Instance.SendMessage(ErrorLevel.Error, result.Error, m_Controller?.FlightSpec?.UniqueId);
                    }
                    else
                    {
                        IsCalculatedWithSuccees = true;
                        // send new
                        String outStr = result.GetMessage(EnrouteTerrainAnalysisResultMessageTypes.Message);
                        // The log hint is appended only when a log message exists. For example,
                        // Message "Analysis complete" becomes "Analysis complete.\nSee the logfile
                        // for further information."
                        if (!String.IsNullOrEmpty(result.GetMessage(EnrouteTerrainAnalysisResultMessageTypes.LogMessage)))
                        {
                            outStr = $"{outStr}.\nSee the logfile for further information.";
                        }
                        m_LastWarningMessageEnrouteTerrainAnalysis = CErrorController.CInfoErrorController.Instance.SendMessage(ErrorLevel.Info, outStr, m_Controller?.FlightSpec?.UniqueId);
                    }
                }
                catch (EndpointNotFoundException excEndpoint)
                {
                    // This catch must stay ahead of the general Exception catch. Otherwise an
                    // unreachable service would get the generic text.
                    m_LastWarningMessageEnrouteTerrainAnalysis = CErrorController.CInfoErrorController.Instance.SendMessage(ErrorLevel.Error, "EnrouteTerrain analysis failed (No end point found).\nSee the logfile for further information.", m_Controller?.FlightSpec?.UniqueId);
                    s_Log.Warning("EnrouteTerrain Analysis failed", excEndpoint);
                }
                catch (Exception exc)
                {
                    m_LastWarningMessageEnrouteTerrainAnalysis = CErrorController.CInfoErrorController.Instance.SendMessage(ErrorLevel.Error, "EnrouteTerrain analysis failed.\nSee the logfile for further information.", m_Controller?.FlightSpec?.UniqueId);
                    s_Log.Warning("EnrouteTerrain Analysis failed", exc);
                }
                finally
                {
                    //View ausblenden
                    WindowVisible = false;
                    // The finally block runs on every path: error state, success or exception. So
                    // the window always closes, IsCalculating always clears and the report is
                    // always stored.
                    IsCalculating = false;
                    (m_Controller.FlightLog.Parrent as EFlightSpecification).EnrouteTerrainAnalysisReport = result;
                }

            }
            catch (Exception exc)
            {
                // Reached when the inner finally itself throws, for example when m_Controller or
                // its FlightLog is null. The UI state is reset here, since the finally did not
                // complete.
                WindowVisible = false;
                IsCalculating = false;
                m_LastWarningMessageEnrouteTerrainAnalysis = CErrorController.CInfoErrorController.Instance.SendMessage(ErrorLevel.Warning, "Internal Error. Failed to initialize calulation of EnrouteTerrain Analysis.\nSee the logfile for further information.", m_Controller?.FlightSpec?.UniqueId);
                s_Log.Warning("EnrouteTerrain Analysis failed - Internal Error", exc);
            }
        }

        /// <summary>
        /// CommandRelay-Methode die feststellt, ob das Fenster schließen Methode aufgerufen werden kann
        /// </summary>
        /// <returns></returns>
        private bool CanCancelDriftdown()
        {
            // The window cannot be closed while a calculation is running.
            if (IsCalculating == true)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// CommandRelay - Methode die feststellt, ob die execute Methode aufgerufen werden kann
        /// </summary>
        /// <returns></returns>
        public bool CanExecuteDriftdown()
        {
            // Used both by the command binding and directly by ShowDefaultDriftdown as a guard
            // against overlapping runs.
            if (IsCalculating == true)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Methode zum schließen.
        /// </summary>
        private void CancelDriftdown()
        {
            WindowVisible = false;
        }

        /// <summary>
        /// Methode die die Listen für die Methoden der Comboboxen belegen
        /// die Methodelisten für den Driftdown-Typ, die Jettisonselektion und Methodenauswahl für den Driftdown-Typ
        /// die Elemente der Comboboxen benennen
        /// </summary>
        private void InitializeComboBoxItems()
        {

            // "Not set" must stay at index 0 in each list, because the Selected getters fall back
            // to element 0.
            List<String> lstType = new List<String>
            {
                "Not set",
                "EngineInop",
                "Depress",
                "Combined",
                "Split"
            };

            List<String> lstMethod = new List<String>
            {
                "Not set",
                "One",
                "Two",
                "Optimum"
            };

            List<String> lstYesOrNo = new List<String>
            {
                "Not set",
                "True",
                "False"

            };

            // Each assignment goes through the property setter and raises PropertyChanged for the
            // bound combo box.
            ComboboxMethod = lstMethod;
            ComboboxDepressMandatory = lstYesOrNo;
            ComboboxType = lstType;
        }
    }
}
