/*
 * Wires up the view model's relay commands and exposes them to the view, and converts cruising
 * level and speed units between the UI enums and the filing specification. It also derives
 * Equipment A codes from an Item 18 entry and builds the notification text for them.
 * OtherInfoToEquipmentsA ticks items in Equipments_A, returns the codes it newly ticked and may
 * raise a flag by reference. GetAutoSelectedEquipsNotification then turns that list and flag into
 * one message. The rest hides the route ribbon and disposes the background worker.
 */
using SelnoTix.Domain.Airport;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.UIInfrastructure.ViewModels;
using GalaSoft.MvvmLight.Command;
using System;
using System.Linq;
using System.Windows;

namespace SelnoTix.Applications.ICAOFlightPlanningLite.ViewModels
{
    /// <summary>
    /// Main view model for the ICAO Flight Plan Lite appliation.
    /// </summary>
    public partial class MainICAOLiteViewModel : ASMainViewModelBase, IDisposable
    {
        #region Properties

        /// <summary>
        /// Lazily fetched: the first read calls AirportWeatherManager.GetInstance and caches the
        /// result in the backing field, and later reads return the cached object.
        /// </summary>
        public AirportWeatherManager AirportWeatherManagerInstance =>
            m_AirportWeatherManagerInstance ?? (m_AirportWeatherManagerInstance = AirportWeatherManager.GetInstance());

        #endregion // Properties

        #region Commands and Related Methods

        /// <summary>
        /// Initializes (or reinitializes) this class's command(s).
        /// </summary>
        public void InitializeCommands()
        {
            // Each call builds new command objects and overwrites the stored ones. The getters
            // below return whatever is stored at the moment they are read.
            m_OpenEquipSelector_A_Command = new RelayCommand(
                () =>
                {
                    // These three selector commands are created without a CanExecute predicate, so
                    // the RelayCommand treats them as always executable.
                    EquipSelectorVisibility_A = Visibility.Visible;
                }
            );

            m_OpenEquipSelector_B_Command = new RelayCommand(
                () =>
                {
                    EquipSelectorVisibility_B = Visibility.Visible;
                }
            );

            m_OpenOtherInfoSelectorCommand = new RelayCommand(
                () =>
                {
                    OtherInfoSelectorVisibility = Visibility.Visible;
                }
            );

            // Unlike the selector commands, copy and validate are gated by their Can… predicates.
            m_CopyShortATCCommand = new RelayCommand(CopyShortATCToClipboard, CanCopyShortATC);

            m_ValidateFlightCommand = new RelayCommand(ValidateFlight, CanValidateFlight);
        }

        #endregion // Commands and Related Methods

        #region Commands

        public System.Windows.Input.ICommand GeneratePDFCommand => m_PDFCommand;

        /// <summary>
        /// Relay Command for the Button Click event
        /// </summary>
        public RelayCommand ShowRouteWindowCommand => m_ShowRouteCommand;

        /// <summary>
        /// Exposed as ICommand so the view can bind to it without depending on the RelayCommand
        /// type.
        /// </summary>
        public System.Windows.Input.ICommand OpenEquipSelector_A_Command => m_OpenEquipSelector_A_Command;

        public System.Windows.Input.ICommand OpenEquipSelector_B_Command => m_OpenEquipSelector_B_Command;

        public System.Windows.Input.ICommand OpenOtherInfoSelectorCommand => m_OpenOtherInfoSelectorCommand;

        /// <summary>
        /// A relay command used to launch the Airport Information module from the magnifier button in Route's section.
        /// </summary>
        public RelayCommand<string> LaunchAirportInfoCommand => launchAirportInfoCommand;

        #endregion // Commands

        #region Methods

        #region ConversionMethods

        /// <summary>
        /// F, V, M and S map to the same-named filing unit, and every other value falls through to
        /// A. For example, CruisingLevelUnit.A goes to EDTOFlightLevelUnit.A.
        /// </summary>
        private EDTOFlightLevelUnit ToFilingFlightLevelUnit(Enums.CruisingLevelUnit levelUnit)
        {
            switch (levelUnit)
            {
                case Enums.CruisingLevelUnit.F:
                    return EDTOFlightLevelUnit.F;

                case Enums.CruisingLevelUnit.V:
                    return EDTOFlightLevelUnit.V;

                case Enums.CruisingLevelUnit.M:
                    return EDTOFlightLevelUnit.M;

                case Enums.CruisingLevelUnit.S:
                    return EDTOFlightLevelUnit.S;

                default:
                    return EDTOFlightLevelUnit.A;
            }
        }

        /// <summary>
        /// With no flight specification there is nothing to read, so the UI starts from F.
        /// </summary>
        private Enums.CruisingLevelUnit FromFilingFlightLevelUnit(EDTOFlightSpecification flightSpec)
        {
            if (flightSpec == null)
            {
                return Enums.CruisingLevelUnit.F;
            }

            EDTOFlightLevelUnit levelUnit = flightSpec.FilingFlightLevelUnit;

            // Default shares the F branch, so any filing unit not listed comes back to the UI as
            // F.
            switch (levelUnit)
            {
                // A filed A comes back as A, so a round trip through these two methods preserves A.
                default:
                case EDTOFlightLevelUnit.F:
                    return Enums.CruisingLevelUnit.F;

                case EDTOFlightLevelUnit.A:
                    return Enums.CruisingLevelUnit.A;

                case EDTOFlightLevelUnit.V:
                    return Enums.CruisingLevelUnit.V;

                case EDTOFlightLevelUnit.S:
                    return Enums.CruisingLevelUnit.S;

                case EDTOFlightLevelUnit.M:
                    return Enums.CruisingLevelUnit.M;
            }
        }

        /// <summary>
        /// N maps to KT, K to KM and M to MACH, and any other value falls back to KT.
        /// </summary>
        private SpeedUnit ToFilingSpeedUnit(Enums.CruisingSpeedUnit speedUnit)
        {
            switch (speedUnit)
            {
                default:
                case Enums.CruisingSpeedUnit.N:
                    return SpeedUnit.KT;

                case Enums.CruisingSpeedUnit.K:
                    return SpeedUnit.KM;

                case Enums.CruisingSpeedUnit.M:
                    return SpeedUnit.MACH;
            }
        }

        /// <summary>
        /// A null anywhere along the chain from specification through aircraft to true air speed
        /// yields N. That matches the fallback of ToFilingSpeedUnit, so a missing speed round-trips
        /// as N to KT to N.
        /// </summary>
        private Enums.CruisingSpeedUnit FromFilingSpeedUnit(EDTOFlightSpecification flightSpec)
        {
            if (flightSpec == null || flightSpec.Aircraft == null || flightSpec.Aircraft.TrueAirSpeed == null)
            {
                return Enums.CruisingSpeedUnit.N;
            }

            SpeedUnit speedUnit = flightSpec.Aircraft.TrueAirSpeed.Unit;

            // Unlisted units share the KT branch and come back as N.
            switch (speedUnit)
            {
                default:
                case SpeedUnit.KT:
                    return Enums.CruisingSpeedUnit.N;

                case SpeedUnit.KM:
                    return Enums.CruisingSpeedUnit.K;

                case SpeedUnit.MACH:
                    return Enums.CruisingSpeedUnit.M;
            }
        }

        #endregion // ConversionMethods

        #endregion // Methods

        #region Private

        #region MessageHandling

        /// <summary>
        /// Builds the message from two independent parts. With codes ["G","D"] and the flag set,
        /// the result is the auto-selected prefix plus "G, D", a blank line, the required-equipment
        /// text and a period. With an empty list and the flag clear, it returns an empty string.
        /// </summary>
        private string GetAutoSelectedEquipsNotification(System.Collections.Generic.List<string> automaticallySelectedEquipments, bool shouldSelectOSEquipsA)
        {
            string result = string.Empty;

            if (automaticallySelectedEquipments.Count > 0)
            {
                result = NotificationStrings.NOTIFICATIONS_EQUIPS_AUTO_SELECTED_STRING + String.Join(", ", automaticallySelectedEquipments);
            }

            if (shouldSelectOSEquipsA)
            {
                // The blank-line separator is added only when the first part was written, so the
                // required text never starts with stray newlines.
                if (result.Length > 0)
                {
                    result += "\n\n";
                }

                result += NotificationStrings.NOTIFICATIONS_EQUIPS_REQUIRED_STRING;
            }

            // The period is appended only to non-empty text, so an empty result stays empty for
            // the caller to test.
            if (result.Length > 0)
            {
                result += ".";
            }

            return result;
        }

        /// <summary>
        /// Ticks Equipment A items implied by the Item 18 indicator and returns only the codes it
        /// newly ticked. Items already ticked are left alone and not reported. The ref flag is only
        /// ever set to true here, never cleared, so the caller must initialise it. Equipments_A is
        /// expected to contain items coded R, G, D, O, S and I, because SingleOrDefault yields null
        /// when a code is absent and the property access on it would then throw.
        /// </summary>
        private System.Collections.Generic.List<string> OtherInfoToEquipmentsA(SelnoTix.UIUtilities.ASOtherInfoSelector.ASOtherInfoItem item18, SelnoTix.Domain.ASInterfaces.EntityInterfaces.Item18Fields indicator, ref bool shouldSelectOSEquipsA)
        {
            System.Collections.Generic.List<string> result = new System.Collections.Generic.List<string>();

            //Process Item18
            if (indicator == SelnoTix.Domain.ASInterfaces.EntityInterfaces.Item18Fields.PBN)
            {
                // Any PBN entry ticks R, whatever codes it holds.
                SelnoTix.UIUtilities.ASEquipmentsSelector.ASEquipSelectorItem SurveillanceTransponder = Equipments_A.SingleOrDefault(e => e.Code == "R");
                if (!SurveillanceTransponder.IsSelected)
                {
                    SurveillanceTransponder.IsSelected = true;
                    result.Add(SurveillanceTransponder.Code);
                }

                string[] gpsGnss = { "B1", "B2", "C1", "C2", "D1", "D2", "O1", "O2" };
                string[] rnp10 = { "B1", "B3", "C1", "C3", "C4", "D1", "D3", "D4", "O1", "O3", "O4" };
                string[] rnato = { "B1", "B4" };
                string[] ils = { "B1", "B5", "C1", "C4", "D1", "D4", "O1", "O4" };

                foreach (var code in gpsGnss)
                {
                    if (item18.ItemValue.Contains(code))
                    {
                        SelnoTix.UIUtilities.ASEquipmentsSelector.ASEquipSelectorItem gpsGnssEquipment = Equipments_A.SingleOrDefault(e => e.Code == "G");
                        if (gpsGnssEquipment.IsSelected)
                        {
                            break;
                        }

                        gpsGnssEquipment.IsSelected = true;
                        result.Add(gpsGnssEquipment.Code);
                        break;
                    }
                }
                // This loop and the next both target D. If this one ticks D, the next finds it
                // already selected and adds nothing, so D appears in the result only once.
                foreach (var code in rnp10)
                {
                    if (item18.ItemValue.Contains(code))
                    {
                        SelnoTix.UIUtilities.ASEquipmentsSelector.ASEquipSelectorItem rnp10Equipment = Equipments_A.SingleOrDefault(e => e.Code == "D");
                        if (rnp10Equipment.IsSelected)
                        {
                            break;
                        }

                        rnp10Equipment.IsSelected = true;
                        result.Add(rnp10Equipment.Code);
                        break;
                    }
                }
                foreach (var code in rnato)
                {
                    if (item18.ItemValue.Contains(code))
                    {
                        SelnoTix.UIUtilities.ASEquipmentsSelector.ASEquipSelectorItem rnatoEquipment = Equipments_A.SingleOrDefault(e => e.Code == "D");
                        SelnoTix.UIUtilities.ASEquipmentsSelector.ASEquipSelectorItem rnp4Equipment = Equipments_A.SingleOrDefault(e => e.Code == "O");
                        SelnoTix.UIUtilities.ASEquipmentsSelector.ASEquipSelectorItem rnav10Equipment = Equipments_A.SingleOrDefault(e => e.Code == "S");

                        if (!rnatoEquipment.IsSelected)
                        {
                            rnatoEquipment.IsSelected = true;
                            result.Add(rnatoEquipment.Code);
                        }

                        // When neither O nor S is ticked, the method does not choose one of them
                        // itself. It only raises the flag so the notification asks for one.
                        if (rnav10Equipment.IsSelected || rnp4Equipment.IsSelected)
                        {
                            break;
                        }

                        shouldSelectOSEquipsA = true;
                        break;
                    }
                }
                foreach (var code in ils)
                {
                    if (item18.ItemValue.Contains(code))
                    {
                        SelnoTix.UIUtilities.ASEquipmentsSelector.ASEquipSelectorItem ilsEquipment = Equipments_A.SingleOrDefault(e => e.Code == "I");
                        if (ilsEquipment.IsSelected)
                        {
                            break;
                        }

                        ilsEquipment.IsSelected = true;
                        result.Add(ilsEquipment.Code);
                        break;
                    }
                }
            }
            else if (indicator == SelnoTix.Domain.ASInterfaces.EntityInterfaces.Item18Fields.C)
            {
                // Indicator C ticks G only. Other indicators tick nothing.
                SelnoTix.UIUtilities.ASEquipmentsSelector.ASEquipSelectorItem rnavirnp1 = Equipments_A.SingleOrDefault(e => e.Code == "G");
                if (!rnavirnp1.IsSelected)
                {
                    rnavirnp1.IsSelected = true;
                    result.Add(rnavirnp1.Code);
                }
            }

            // The code string is regenerated on every call, even when nothing was ticked or the
            // indicator is neither PBN nor C.
            Equipments_A_Code = SelnoTix.UIUtilities.ASEquipmentsSelector.ASEquipmentsUtility.Instance.GenerateEquipmentsCode(Equipments_A, false);
            return result;
        }

        #endregion // MessageHandling

        #region RouteRibbon

        /// <summary>
        /// If the route group's first page is selected, selection moves to the main group's first
        /// page before the group is collapsed, so a page in a hidden group is not left selected.
        /// Both groups are expected to have at least one page, since First throws on an empty
        /// collection.
        /// </summary>
        internal void HideRouteRibbon()
        {
            if (m_RouteRibbonGroup.Pages.First().IsSelected)
            {
                m_RouteRibbonGroup.Pages.First().IsSelected = false;
                m_MainGroup.Pages.First().IsSelected = true;
            }

            m_RouteRibbonGroup.Visibility = Visibility.Collapsed;
        }

        #endregion

        #endregion // Private

        #region Dispose

        /// <summary>
        /// Managed resources are released only when disposing is true. A call with false releases
        /// nothing.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                m_BackgroundWorker?.Dispose();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            // Dispose(true) has already released the resources, so GC.SuppressFinalize tells the
            // runtime it need not finalize this object.
            GC.SuppressFinalize(this);
        }

        #endregion // Dispose
    }
}
