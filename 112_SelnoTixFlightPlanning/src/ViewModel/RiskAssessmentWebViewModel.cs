/*
 * Backs a risk assessment web dialog. Ok and Cancel send a CloseMessage with the matching result
 * through the default Messenger. OpenRiskAssessment asks the adapter for a session URI from the
 * controller's flight specification, selected route and route time, and publishes it through a
 * bindable property.
 */
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASFlight.Mediator.Adapters.RiskAssessment;
using SelnoTix.FlightPlanningViewBaseClasses.Messages;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.Utility.ASErrorHandling;
using GalaSoft.MvvmLight.Command;
using GalaSoft.MvvmLight.Messaging;
using System;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public class RiskAssessmentWebViewModel : ASViewModelBase
    {
        private static readonly ASLog Log = ASLogManager.Instance.GetLogger(typeof(RiskAssessmentWebViewModel));

        public RelayCommand CancelCommand { get; private set; }
        public RelayCommand OkCommand { get; private set; }

        public RiskAssessmentWebViewModel()
        {
            // Neither command has a CanExecute predicate, so both are always enabled.
            CancelCommand = new RelayCommand(Cancel);
            OkCommand = new RelayCommand(Ok);
        }

        private void Ok()
        {
            Messenger.Default.Send(new CloseMessage(MessageResult.OK));
        }

        private void Cancel()
        {
            Messenger.Default.Send(new CloseMessage(MessageResult.Cancel));
        }


        private Uri riskAssessmentSessionUri;
        /// <summary>
        /// The setter raises a change notification on every assignment, even when the value is the
        /// same.
        /// </summary>
        public Uri RiskAssessmentSessionUri 
        {
            get
            {
                return riskAssessmentSessionUri;
            }

            set
            {
                riskAssessmentSessionUri = value;
                RaisePropertyChanged(() => RiskAssessmentSessionUri);
            }
        }


        /// <summary>
        /// When the response fails, the controller warning is shown first and then an Exception
        /// carrying the response message is thrown; RiskAssessmentSessionUri keeps its previous
        /// value.
        /// </summary>
        public void OpenRiskAssessment(CFlightDataController controller)
        {
            try
            {
                var response = MRiskAssessmentAdapter.GetRiskAssessmentUri(controller.FlightSpec, controller.SelectedRoute, controller.RouteTime);
                
                if (response.Status)
                {
                    RiskAssessmentSessionUri = response.Value;
                }
                else
                {
                    controller.ShowRiskAssessmentGeneratingReportWarning();
                    throw new Exception(response.Message);
                }
            }
            catch (Exception)
            {
                throw;
            }
        }
    }
}
