/*
 * Lists the MEL limitations of the current flight specification in a preview pane. The constructor
 * subscribes to flight log and flight specification changes, and Update then signals data
 * availability on the preview item and calls RefreshPreview. RefreshPreview rebuilds Limitations,
 * whose setter raises PropertyChanged for the MinEquipmentListView bound to this instance. The
 * guide interface members do nothing: no guide change is accepted and the validation state is the
 * default value.
 */
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Controller.FlightDataController.Exceptions;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.FlightPlanningViewBaseClasses.Enums;
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.FlightPlanningViewBaseClasses.Validation;
using SelnoTix.UIInfrastructure.ViewModels;
using SelnoTix.UIUtilities.Preview_Control;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using System;
using System.Collections.Generic;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public class MinEquipmentListViewModel : SelnoTix.UIInfrastructure.ViewModels.ASViewModelBase, SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern.IObserver, SelnoTix.FlightPlanningViewBaseClasses.Interface.IGuideEnabledViewModel, SelnoTix.UIUtilities.Preview_Control.IPreviewEnabledViewModel
    {

        /// <summary>
        /// Source of the flight specification and of the change events this instance observes.
        /// </summary>
        protected readonly SelnoTix.Controller.FlightDataController.CFlightDataController MFlightDataController;
        protected SelnoTix.UIUtilities.Preview_Control.ASPreviewItem MPreviewItem;
        private const string Header = "MEL";
        private List<IEMelLimitation> limitations;
        public MinEquipmentListViewModel(CFlightDataController flightDataController)
        {
            MFlightDataController = flightDataController;
            limitations = new List<IEMelLimitation>();

            MFlightDataController.Subscribe(this, CFlightDataController.FlightLogChangedEvent);
            MFlightDataController.Subscribe(this, CFlightDataController.FlightSpecificationChangedEvent);
            MFlightDataController.RegisterForExceptionNotification<ASFlightDataControllerPDFException>(HandleGenerationException);

            // PreviewItem creates its item on first access, so the null check never fails here and
            // the signal depends only on IsDataAvailable.
            if (IsDataAvailable && PreviewItem != null)
                PreviewItem.SignalNewDataAvailable();

        }

        private bool IsDataAvailable
        {
            // Each link of the chain is checked, so a missing controller, specification or MEL
            // specification all count as no data.
            get { return MFlightDataController != null && MFlightDataController.FlightSpec != null && MFlightDataController.FlightSpec.MelSpecification != null; }
        }
        #region IPreviewEnabledViewModel Implementation

        public SelnoTix.UIUtilities.Preview_Control.ASPreviewItem PreviewItem
        {
            get
            {

                // The preview item calls back into CreatePreviewContent to build its view and into
                // RefreshPreview to reload the list.
                return MPreviewItem ?? (MPreviewItem = new ASPreviewItem()
                {
                    Header = Header,
                    GenerateUIElement = CreatePreviewContent,
                    RefreshContent = RefreshPreview
                });
            }
        }

        public void RefreshPreview() { RefreshMelItems(); }

        /// <summary>
        /// A failed PDF generation reported by the controller marks the preview as having no data.
        /// </summary>
        public void HandleGenerationException(SelnoTix.Utility.ASErrorHandling.ASException ex) { PreviewItem.SignalDataNotAvailable(); }
        public System.Windows.UIElement CreatePreviewContent() { return new SelnoTix.FlightPlanning.View.MinEquipmentListView() { DataContext = this }; }

        #endregion

        #region IObserver Implementation

        public bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
        {
            // Missing data wins over the event type: any event then marks the preview empty, and
            // RefreshPreview resets Limitations to an empty list.
            if (!IsDataAvailable)
            {
                PreviewItem.SignalDataNotAvailable();
                RefreshPreview();
                return true;
            }

            if (!(raisedEvent.Equals(CFlightDataController.FlightLogChangedEvent)) &&
                !(raisedEvent.Equals(CFlightDataController.FlightSpecificationChangedEvent)))
                return true;

            // Only the two subscribed change events reach this point with data present.
            PreviewItem.SignalNewDataAvailable();
            RefreshPreview();
            return true;
        }

        public void OnExceptionoccurred(ASException exeption)
        {
        }
        #endregion IObserver Implementation

        #region IGuidedEnabledViewModel Implementation
        /// <summary>
        /// Returns false for every change; GetValidationState returns the default value and
        /// SelectedGuideItemChanged does nothing.
        /// </summary>
        public bool CanAcceptGuideChange(GuideItemChange guideChange)
        {
            return false;
        }

        public ValidationState GetValidationState()
        {
            return default(ValidationState);
        }

        public void SelectedGuideItemChanged(GuideItemTypes selectedGuideType)
        {
        }
        #endregion //IGuidedEnabledViewModel Implementation

        private void RefreshMelItems()
        {
            // Assigns through the property, so PropertyChanged is raised when the data is missing
            // and the list is reset to empty.
            Limitations = new List<IEMelLimitation>();
            if (!IsDataAvailable)
                return;

            // Copies the items into a new list, so the bound property receives a new instance;
            // with no limitations the result stays empty.
            var tmp = new List<IEMelLimitation>();
            foreach (var melItem in MFlightDataController.FlightSpec.MelSpecification.MelLimitations)
            {
                tmp.Add(melItem);
            }

            Limitations = tmp;
        }

        public List<IEMelLimitation> Limitations
        {
            get
            {
                return limitations;
            }
            set
            {
                // Every assignment raises PropertyChanged, even for the same list, so the view
                // refreshes after each rebuild.
                limitations = value;
                RaisePropertyChanged(() => Limitations);
            }
        }
    }
}
