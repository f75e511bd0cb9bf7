/*
 * Checks a typed ATC flight plan string with a flight plan validation web service and exposes the
 * outcome. ValidateRouteCommand is enabled only for text starting with "(FPL-". Running it sets
 * IsBusy and calls the service on a thread-pool task. The task turns the reply, or the lack of
 * one, into an NMValidationResult and passes it to RouteValidationCompleted, which stores it and
 * clears IsBusy.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using System.ComponentModel;

using SelnoTix.Controller.RouteDataController;
using SelnoTix.UIInfrastructure.ViewModels;

using SelnoTix.Foundation.ASWebServices.FlightPlanValidationAndRouteAssistanceServiceReference;

using GalaSoft.MvvmLight.Command;
using SelnoTix.Foundation.ASWebServices;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public class RouteValidationViewModel : ASViewModelBase
    {
        public CRouteDataController RouteDataController { get; }
        public SpecificRouteTypeModel Parent { get; }
        private string _atcFlightplan;
        private NMValidationResult _nmValidationResult;

        public RouteValidationViewModel(SpecificRouteTypeModel parent)
        {
            Parent = parent;
            // Parent is stored even when it is null; RouteDataController is taken only from a
            // non-null parent.
            if (parent == null) return;
            RouteDataController = parent.RouteDataController;
        }

        public string AtcFlightplan
        {
            get{ return _atcFlightplan; }
            set { Set(() => AtcFlightplan, ref _atcFlightplan, value);}
        }

        public NMValidationResult NMValidationResult
        {
            get { return _nmValidationResult; }
            set
            {
                _nmValidationResult = value;
                RaisePropertyChanged("NMValidationResult");  //NM Validation was not directly bound, therefore index observer did not update downstream bindings without manual raise
            }
        }


        /// <summary>
        /// The command is created on first access and then reused.
        /// </summary>
        public RelayCommand _validateRouteCommand;

        public RelayCommand ValidateRouteCommand
        {
            get
            {
                if (_validateRouteCommand == null)
                    _validateRouteCommand = new RelayCommand(() => ValidateRouteAsync(), () => ValidateRoute_CanExecute());

                return _validateRouteCommand;
            }
        }

        /// <summary>
        /// async void: exceptions are caught here and reported as a missing result. IsBusy is
        /// cleared only through the completion callback.
        /// </summary>
        private async void ValidateRouteAsync()
        {
            try
            {
                IsBusy = true;
                // The callback runs inside Task.Run, so NMValidationResult and IsBusy are set, and
                // their notifications raised, on a thread-pool thread.
                await ValidateRoute(AtcFlightplan, ((validationResult) => RouteValidationCompleted(validationResult)));
            }
            catch (Exception)
            {
                // Also catches exceptions thrown by the callback itself, so completion may run a
                // second time with the NORESULT result.
                RouteValidationCompleted(GetNullValidationResult());
            }
        }

        /// <summary>
        /// This is the only place that clears IsBusy.
        /// </summary>
        private void RouteValidationCompleted (NMValidationResult validationResult)
        {
            NMValidationResult = validationResult;
            IsBusy = false;
        }


        private bool _isBusy = false;
        public bool IsBusy
        {
            get { return _isBusy; }
            set
            {
                _isBusy = value;
                RaisePropertyChanged("IsBusy");
            }
        }


        /// <summary>
        /// Uses the name of the current account of RouteDataController.User; a null reply and a
        /// converted reply each end in exactly one callback, and exceptions reach the caller
        /// through the awaited task.
        /// </summary>
        private async Task ValidateRoute(string flightplan, Action<NMValidationResult> callback)
        {
            await Task.Run(() =>
            {
                var validationResult = WebServiceFactoryFacade.GetFlightPlanValidationService().ValidateViaFPLString(RouteDataController.User.CurrentAccount.Name, flightplan);

                //Null means no answer from webservice so report NULL result
                if (validationResult == null)
                {
                    callback(GetNullValidationResult());
                    return;
                }

                callback(ConvertResult(validationResult));
            });
        }

        /// <summary>
        /// Copies the reply's input errors and IFPS errors into new lists, so the result does not
        /// share the reply's collections.
        /// </summary>
        private NMValidationResult ConvertResult(clsFlightPlanValidationReply flightPlanValidationReply)
        {
            if (flightPlanValidationReply == null)
                return GetNullValidationResult();

            return new NMValidationResult
            {
                InputErrors = new List<InputValidationError>(flightPlanValidationReply.InputValidationErrors),
                ValidationErrors = new List<IFPSError>(flightPlanValidationReply.IfpsErrors)
            };
        }

        /// <summary>
        /// Only InputErrors is filled, with one FAIL entry coded NORESULT; ValidationErrors is left
        /// unset.
        /// </summary>
        private NMValidationResult GetNullValidationResult()
        {
            return new NMValidationResult
            {
                InputErrors = new List<InputValidationError>
                {
                    new InputValidationError
                    {
                        Description = "NM Validation request returned no result!",
                        Code = "NORESULT",
                        Category = "FAIL"
                    }
                }
            };
        }

        private bool m_IsATCFlightplanTextboxFocused;
        public bool IsATCFlightplanTextboxFocused
        {
            get { return m_IsATCFlightplanTextboxFocused; }
            set
            {
                // Raises a notification only on an actual change, so setting the same value again
                // does nothing.
                if (value != m_IsATCFlightplanTextboxFocused)
                {
                    m_IsATCFlightplanTextboxFocused = value;
                    RaisePropertyChanged(() => IsATCFlightplanTextboxFocused);
                }
            }
        }


        private bool ValidateRoute_CanExecute()
        {
            if (String.IsNullOrEmpty(AtcFlightplan))
                return false;

            // For example, "(FPL-ABC" passes, while "FPL-ABC" or text with a leading space fails.
            if (!AtcFlightplan.StartsWith("(FPL-"))
                return false;

            return true;
        }
    }
}
