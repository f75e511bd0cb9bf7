/*
 * View model for the reclearance status dialog, bound to one flight specification that is required
 * at construction. It holds the remaining fuel and current flight level as raw strings and a Show
 * flag for the dialog. It exposes the aircraft weight unit for labelling. Cancel clears both
 * inputs and hides the dialog. CloseCommand is supplied from outside through its setter.
 */
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.UIInfrastructure.ViewModels;
using GalaSoft.MvvmLight.Command;
using System;
using System.Windows;

namespace SelnoTix.UIUtilities.ASReclearanceStatusDialog
{
    public class ReclearanceStatusDialogViewModel : ASViewModelBase
    {
        private EFlightSpecification m_flightSpec;
        private bool m_show;

        private RelayCommand m_cancelCommand;
        private RelayCommand<EFlightSpecification> m_CloseCommand;

        private String m_remainingFuel;
        private String m_currentFlightlevel;

        /// <summary>
        /// Rejecting null here keeps m_flightSpec set for the object's life, so CanCancel returns
        /// true after construction.
        /// </summary>
        public ReclearanceStatusDialogViewModel(EFlightSpecification flightSpec)
        {
            if (flightSpec == null)
            {
                throw new ArgumentNullException();
            }

            m_flightSpec = flightSpec;
            Initialize();
        }

        private void Initialize()
        {
        }

        public bool Show
        {
            get { return m_show; }
            set
            {
                m_show = value;
                RaisePropertyChanged(() => Show);
            }
        }

        /// <summary>
        /// Kept as a string so the view can bind text directly; digit filtering happens in the
        /// dialog's code-behind.
        /// </summary>
        public String RemainingFuel
        {
            get { return m_remainingFuel; }
            set
            {
                m_remainingFuel = value;
                RaisePropertyChanged(() => RemainingFuel);
            }
        }

        public String CurrentFlightlevel
        {
            get { return m_currentFlightlevel; }
            set
            {
                m_currentFlightlevel = value;
                RaisePropertyChanged(() => CurrentFlightlevel);
            }
        }

        /// <summary>
        /// Returns "" when there is no spec or no aircraft. Otherwise it reads the abbreviation
        /// from the aircraft type's weight unit.
        /// </summary>
        public String WeightUnit
        {
            get
            {
                if(m_flightSpec == null || m_flightSpec.Aircraft == null)
                {
                    return String.Empty;
                }
                return m_flightSpec.Aircraft.Type.WeightUnit.Abrevation;
            }
        }

        public RelayCommand<EFlightSpecification> CloseCommand
        {
            get { return m_CloseCommand; }
            set
            {
                m_CloseCommand = value;
                RaisePropertyChanged(() => CloseCommand);
            }
        }

        /// <summary>
        /// Built once on first read and cached, so the view always binds to the same command. Its
        /// CanExecute defers to CanCancel.
        /// </summary>
        public RelayCommand CancelCommand
        {
            get
            {
                if (m_cancelCommand == null)
                {
                    m_cancelCommand = new RelayCommand(
                        () =>
                        {
                            // Inputs are cleared before hiding, so the next time the dialog is
                            // shown it starts empty.
                            ResetOptions();
                            Show = false;
                        },
                        () =>
                        {
                            return CanCancel();
                        });
                }

                return m_cancelCommand;
            }
        }

        public EFlightSpecification FlightSpec
        {
            get { return m_flightSpec; }
        }

        private bool CanCancel()
        {
            return m_flightSpec != null;
        }

        private bool CanAcceptResult()
        {
            return m_flightSpec != null;
        }

        /// <summary>
        /// Sets the fields to null rather than "", which a text binding shows as empty.
        /// </summary>
        private void ResetOptions()
        {
            RemainingFuel = null;
            CurrentFlightlevel = null;
        }
    }
}
