/*
 * Narrows the shared message log to one flight and shows it as a preview panel. A message is
 * accepted only when it has text, is not already listed, and is either general or sent for the
 * flight specification whose id is captured at construction. After each base Update the preview
 * item is told whether data is available, then the Messages binding is refreshed. Data counts as
 * available only with both airports set and at least one message.
 */
using SelnoTix.Controller.FlightDataController;
using SelnoTix.FlightPlanning.Exceptions;
using SelnoTix.FlightPlanning.View;
using SelnoTix.UIUtilities.Preview_Control;
using SelnoTix.Utilities.ASDesignPatterns.ASObserverPattern;
using SelnoTix.Utility.ASErrorHandling;
using CErrorController;
using System;
using System.Linq;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public class FlightMessageLogViewModel : MessageLogViewModel, IPreviewEnabledViewModel
    {
        private ASPreviewItem m_PreviewItem;
        private readonly object refreshLock = new object(); //refresh lock to prevent simultaneous updating of flightlog data and chart series items.

        /// <summary>
        /// Throws NorveTiaException on a null controller. It reads FlightSpec.UniqueId at once, so
        /// the controller must already hold a specification.
        /// </summary>
        public FlightMessageLogViewModel(CFlightDataController controller)
        {
            if (controller == null)
            {
                throw new NorveTiaException();
            }

            FlightDataController = controller;
            ParentId = FlightDataController.FlightSpec.UniqueId;

            // Signals the preview only if messages already qualify at construction time.
            if (IsDataAvailable && PreviewItem != null)
            {
                PreviewItem.SignalNewDataAvailable();
            }
        }

        protected CFlightDataController FlightDataController { get; }

        #region Getter and Setter

        public ASPreviewItem PreviewItem
        {
            get
            {
                if (m_PreviewItem == null)
                {
                    m_PreviewItem = new ASPreviewItem
                    {
                        Header = "Log",
                        GenerateUIElement = CreateMessageLogPreviewContent,
                        RefreshContent = RefreshPreview
                    };
                }
                return m_PreviewItem;
            }
        }

        public FlightMessageLogView FlightMessageLogView { get; private set; }

        #endregion

        public FlightMessageLogView CreateMessageLogPreviewContent()
        {
            FlightMessageLogView = new FlightMessageLogView();

            var viewModel = this;
            FlightMessageLogView.DataContext = viewModel;
            return FlightMessageLogView;
        }

        /// <summary>
        /// Fixed at construction, so a later change of the controller's specification does not
        /// change which sender id is accepted.
        /// </summary>
        private Guid ParentId { get; }

        public override bool Update(ISubject source, IEvent raisedEvent, EventArgs args = null)
        {
            var returnValue = base.Update(source, raisedEvent, args);

            if (!IsDataAvailable)
            {
                PreviewItem.SignalDataNotAvailable();
            }
            else
            {
                PreviewItem.SignalNewDataAvailable();
            }
            RefreshPreview();

            return returnValue;
        }

        /// <summary>
        /// A message with SenderId Guid.Empty passes as general, and one with the parent id passes
        /// as specific; any other id is rejected. Text equal to a listed message's text is rejected
        /// even if the sender differs.
        /// </summary>
        protected override bool ShouldIHandleMessage(ASErrorMessage message)
        {
            if (string.IsNullOrEmpty(message.ErrorString))
            {
                return false;
            }

            // Duplicates are detected by comparing text only, against every listed message.
            var isNotDuplicate = Messages.All(m => m.ErrorString != message.ErrorString);
            if (!isNotDuplicate)
            {
                return false;
            }

            var isGeneralMessage = message.SenderId == Guid.Empty;
            var isSpecificMessage = (message.SenderId != Guid.Empty) && (message.SenderId == ParentId);
            if (!isGeneralMessage && !isSpecificMessage)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// False when the controller, its specification or either airport is missing; otherwise
        /// true only if Messages has at least one entry.
        /// </summary>
        protected override bool IsDataAvailable
        {
            get
            {
                var returnValue = FlightDataController != null
                    && FlightDataController.FlightSpec != null
                    && FlightDataController.FlightSpec.DepartureAirport != null
                    && FlightDataController.FlightSpec.DestinationAirport != null;

                if (returnValue)
                    returnValue = Messages.Any();

                return returnValue;
            }
        }

        /// <summary>
        /// Skips the notification when no data is available, so the panel keeps what it last
        /// showed.
        /// </summary>
        public void RefreshPreview()
        {
            if (IsDataAvailable)
            {
                lock (refreshLock)
                {
                    RaisePropertyChanged(() => Messages);
                }
            }
        }



        /// <summary>
        /// Dropping the preview item means a later read of PreviewItem creates a new one.
        /// </summary>
        public override void OnClose()
        {
            base.OnClose();
            m_PreviewItem = null;
            
        }
    }
}
