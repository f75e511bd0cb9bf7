/*
 * Code-behind for a WPF flight view that reacts to MVVM Light messenger requests, layout handler
 * events and summary mouse gestures. Requests to open runway analysis or risk assessment are acted
 * on only by the view whose view model shares the sender's FlightDataController. That view shows a
 * modal web dialog backed by a freshly keyed SimpleIoc view model and replies Yes or No through
 * the message callback. A layout handler given through Insert is subscribed in OnWindowLoaded, so
 * that it can capture and restore the DevExpress docking layout as XML text. Dispose removes the
 * layout, messenger and event subscriptions and clears this element's bindings.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using SelnoTix.FlightPlanning.ViewModel;
using Microsoft.Windows.Controls;
using DevExpress.Xpf.Docking;
using GalaSoft.MvvmLight.Messaging;
using SelnoTix.FlightPlanning.Layout;
using System.IO;
using System.Windows.Input;
using SelnoTix.Controller.FlightDataController;
using SelnoTix.Domain.ASFlight;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.FlightPlanning.View.RunwayAnalysis;
using SelnoTix.FlightPlanning.ViewModel.RunwayAnalysis;
using SelnoTix.FlightPlanningViewBaseClasses.Messages;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.Utility.ASUnits.ASMass;
using GalaSoft.MvvmLight.Ioc;
using TelemetryController;

namespace SelnoTix.FlightPlanning.View
{
    public partial class FlightView : UserControl, IDisposable
    {
        /// <summary>
        /// One static logger is shared by every FlightView instance.
        /// </summary>
        static ASLog s_Log = ASLogManager.Instance.GetLogger(typeof(FlightView));

        /// <summary>
        /// Stays null until Insert is called; OnWindowLoaded and Dispose both dereference it.
        /// </summary>
        ILayoutHandler _layoutHandler = null;
        /// <summary>
        /// Per-instance flag that stays true across later Loaded events of the same view.
        /// </summary>
        private bool _initialLayoutHasBeenSet;

        /// <summary>
        /// Constructor.
        /// </summary>
        public FlightView()
        {
            InitializeComponent();

            this.LostFocus += FlightView_LostFocus;
            this.Loaded += FlightView_Loaded;
            this.DataContextChanged += FlightView_DataContextChanged;

            // Runs on every construction, but the static flag inside lets only the first call
            // register.
            initClassHandler();

            // All three registrations use this view as recipient, so the single Unregister(this)
            // in Dispose removes them together.
            Messenger.Default.Register<FlightPlanningSaveSummaryViewZoomMessage>(this, saveSummaryViewZoom);
            Messenger.Default.Register<NotificationMessageAction<OpenRunwayAnalysisWebMessage>>(this, OpenRunwayAnalysisWeb);
            Messenger.Default.Register<NotificationMessageAction<OpenRiskAssessmentMessage>>(this, OpenRiskAssessment);
        }

        /// <summary>
        /// Opens the runway analysis web view for the flight of this view and reports the dialog result.
        /// </summary>
        private void OpenRunwayAnalysisWeb(NotificationMessageAction<OpenRunwayAnalysisWebMessage> messageAction)
        {
            try
            {
                // The message goes to every registered FlightView. A view whose view model holds a
                // different FlightDataController instance returns here without calling Execute, so
                // only the matching view replies.
                if (!ReferenceEquals(((RunwayAnalysisViewModel) messageAction.Sender).FlightDataController,
                        ((FlightViewModel) this.DataContext).FlightDataController
                    )
                   )
                    return;
                
                string uniqueKey = Guid.NewGuid().ToString(); //simple way to guarantee uniqueness
                // A new key gives a separate view model instance for each dialog, which the Closed
                // handler later unregisters.
                var viewModel = SimpleIoc.Default.GetInstance<RunwayAnalysisWebViewModel>(uniqueKey);

                EFlightSpecification flight = ((RunwayAnalysisViewModel) messageAction.Sender).FlightDataController.FlightSpec;
                var currentDataController = ((RunwayAnalysisViewModel)messageAction.Sender).FlightDataController;
                // Every mass below is converted into the weight unit of the aircraft type, and
                // that unit's abbreviation is sent alongside.
                IMassUnit aircraftMassUnit = flight.Aircraft.Type.WeightUnit;

                // A missing airport is sent as an empty string, and the departure time is sent as
                // twelve digits with no separators. Each mass is converted, rounded to a whole
                // number, cast to int and sent as text without a unit.
                var parameters = new RunwayAnalysisWebViewModel.OpenRunWayAnalysisParameters()
                {
                    Gufi = flight.Gufi.ToString(),
                    Account = flight.User.CurrentAccount.Name,
                    Username = flight.User.UserName.UserName,
                    AirCraftId = flight.Aircraft.ATCInfo.Ident,
                    AirCraftRegNumber = flight.Aircraft.TailNumber,
                    Std = flight.DepartureTime.ToString("yyyyMMddHHmm"),
                    Dep = flight.DepartureAirport != null ? flight.DepartureAirport.Identifier : string.Empty,
                    Dest = flight.DestinationAirport != null ? flight.DestinationAirport.Identifier : string.Empty,
                    Alt1 = flight.ALT1 != null ? flight.ALT1.Identifier : string.Empty,
                    Alt2 = flight.ALT2 != null ? flight.ALT2.Identifier : string.Empty,
                    AltTakeOff = flight.DALT != null ? flight.DALT.Identifier : string.Empty,
                    WeightUnit = flight.Aircraft.Type.WeightUnit.Abrevation,
                    MaximumLandingWeight = ((int) Math.Round(flight.LandingMassLimit.In(aircraftMassUnit, roundingDecimals: -1),0)).ToString(),
                    MaximumTakeoffWeight = ((int) Math.Round(flight.TakeOffMassLimit.In(aircraftMassUnit, roundingDecimals: -1),0)).ToString(),
                    EstimatedLandingWeight = ((int) Math.Round(currentDataController.AircraftLandingMass.In(aircraftMassUnit, roundingDecimals: -1),0)).ToString(),
                    ZeroFuelMass = ((int) Math.Round(currentDataController.AircraftZeroFuelMass.In(aircraftMassUnit, roundingDecimals: -1),0)).ToString(),
                    ActualTakeoffWeight = ((int) Math.Round(currentDataController.AircraftTakeOffMass.In(aircraftMassUnit, roundingDecimals: -1),0)).ToString()
                };

                // Parameters reach the view model before the window is created, so the window
                // opens with them already applied.
                viewModel.OpenRunwayAnalysis(parameters);

                var runwayAnalysisView = new RunwayAnalysisWebView
                {
                    DataContext = viewModel
                };

                // Unregistering on Closed removes this dialog's keyed instance from the container
                // once the window closes.
                runwayAnalysisView.Closed += (sender, args) =>
                    SimpleIoc.Default.Unregister<RunwayAnalysisWebViewModel>(uniqueKey); 

                // ShowDialog blocks until the window closes, so the reply below is sent only after
                // the user is done.
                bool? result = runwayAnalysisView.ShowDialog();

                // Both null and false count as No; only a true result sends Yes.
                if (!result.HasValue || !result.Value)
                {
                    messageAction.Execute(new OpenRunwayAnalysisWebMessage
                    {
                        Result = MessageResult.No
                    });
                }
                else
                {
                    messageAction.Execute(new OpenRunwayAnalysisWebMessage
                    {
                        Result = MessageResult.Yes
                    });
                }
            }
            catch (Exception exception)
            {
                // On failure the sender still gets a No reply, as in the risk assessment path below.
                s_Log.CriticalError("Error on Open OpenRunwayAnalysisWeb.", exception); 
                messageAction.Execute(new OpenRunwayAnalysisWebMessage
                {
                    Result = MessageResult.No
                });
            }
        }

        /// <summary>
        /// Opens the risk assessment web view for the flight of this view and reports the dialog result.
        /// </summary>
        private void OpenRiskAssessment(NotificationMessageAction<OpenRiskAssessmentMessage> messageAction)
        {
            try
            {
                // Same matching rule as the runway path, but the controller is reached through the
                // sender's Parent.
                if (!ReferenceEquals(((SpecificRouteTypeModel) messageAction.Sender).Parent.FlightDataController,
                        ((FlightViewModel) this.DataContext).FlightDataController
                    )
                   )
                    return;

                var flightDataController = ((SpecificRouteTypeModel) messageAction.Sender).Parent.FlightDataController;

                // ReferenceEquals(null, null) is true, so a view with no controller matches a
                // sender with no controller and reaches this check, which returns without a reply.
                if (flightDataController == null)
                {
                    return;
                }

                // Without a flight spec, a selected route and its waypoint list, no dialog opens
                // and no reply is sent.
                if (flightDataController.FlightSpec == null ||
                    flightDataController.SelectedRoute == null ||
                    flightDataController.SelectedRoute.RouteWaypoints == null)
                {
                    return;
                }

                string uniqueKey = Guid.NewGuid().ToString(); //simple way to guarantee uniqueness
                var viewModel = SimpleIoc.Default.GetInstance<RiskAssessmentWebViewModel>(uniqueKey);

                // Unlike the runway path, the whole controller is handed to the view model instead
                // of a flat parameter set.
                viewModel.OpenRiskAssessment(flightDataController);

                var riskAssessmentView = new RiskAssessmentWebView
                {
                    DataContext = viewModel
                };

                riskAssessmentView.Closed  += (sender, args) =>
                    SimpleIoc.Default.Unregister<RiskAssessmentWebViewModel>(uniqueKey);

                bool? result = riskAssessmentView.ShowDialog();

                if (!result.HasValue || !result.Value)
                {
                    messageAction.Execute(new OpenRiskAssessmentMessage
                    {
                        Result = MessageResult.No
                    });
                }
                else
                {
                    messageAction.Execute(new OpenRiskAssessmentMessage
                    {
                        Result = MessageResult.Yes
                    });
                }
            }
            catch (Exception exception)
            {
                s_Log.CriticalError("Error on opening Risk Assessment.", exception);
                // Any exception, including a failed cast of Sender or DataContext, still sends a
                // No reply.
                messageAction.Execute(new OpenRiskAssessmentMessage
                {
                    Result = MessageResult.No
                });
            }
        }


        #region Textbox control

        /// <summary>
        /// Class handlers apply to every TextBox in the application, not just this view, and are
        /// added only once, by the first FlightView built.
        /// </summary>
        private static bool s_ClassHandlerRegistered;

        /// <summary>
        /// The final true argument (handledEventsToo) makes the handler run even when another
        /// handler already marked the event handled. Both keyboard focus and mouse capture lead to
        /// HandleGotFocusEvent, so tabbing into or clicking on any TextBox selects its whole text.
        /// </summary>
        private static void initClassHandler()
        {
            if (s_ClassHandlerRegistered)
                return;
            // The flag is set before registering, so a later constructor call returns at the check
            // above.
            s_ClassHandlerRegistered = true;

            EventManager.RegisterClassHandler(typeof(TextBox), UIElement.GotKeyboardFocusEvent, new RoutedEventHandler(HandleGotFocusEvent), true);
            EventManager.RegisterClassHandler(typeof(TextBox), UIElement.GotMouseCaptureEvent, new RoutedEventHandler(HandleGotFocusEvent), true);
        }

        void FlightView_LostFocus(object sender, RoutedEventArgs e)
        {
        }

        void FlightView_DataContextChanged(object sender, System.Windows.DependencyPropertyChangedEventArgs e)
        {
        }

        private void FlightView_Loaded(object sender, RoutedEventArgs e)
        {
        }

        /// <summary>
        /// Receives events from every TextBox in the application, because it is registered as a
        /// class handler.
        /// </summary>
        private static void HandleGotFocusEvent(object sender, RoutedEventArgs e)
        {
            if (sender is TextBox)
                (sender as TextBox).SelectAll();
        }

        #endregion

        #region Layout

        /// <summary>
        /// Method for inserting layout handler
        /// </summary>
        /// <param name="layoutHandler">Layout handler object</param>
        internal void Insert(ILayoutHandler layoutHandler)
        {
            // Must run before the view is loaded, because OnWindowLoaded subscribes to this
            // handler's events.
            _layoutHandler = layoutHandler;
        }

        /// <summary>
        /// Method for adding layout handlers
        /// </summary>
        private void AddLayoutHandlers()
        {
            // The handler's two events call back into CaptureLayout and ApplyLayout, passing a
            // layout name or the layout XML.
            _layoutHandler.LayoutReadyToCapture += CaptureLayout;
            _layoutHandler.LayoutReadyToApply += ApplyLayout;
        }

        /// <summary>
        /// Method for removing layout handlers
        /// </summary>
        private void RemoveLayoutHandlers()
        {
            // Removing a delegate that was never added has no effect on a C# event, so this is
            // harmless before the first subscription.
            _layoutHandler.LayoutReadyToCapture -= CaptureLayout;
            _layoutHandler.LayoutReadyToApply -= ApplyLayout;
        }

        /// <summary>
        /// Method that makes it possible to capture a layout
        /// </summary>
        private void CaptureLayout(string name)
        {
            using (var memoryStream = new MemoryStream())
            {
                // LayoutControl writes the current docking layout into the stream as bytes.
                LayoutControl.SaveLayoutToStream(memoryStream);

                var captured = memoryStream.ToArray();
                // The bytes are decoded as UTF-8, and a leading byte order mark character is
                // stripped so the stored string begins at the XML itself.
                var capturedString = System.Text.Encoding.UTF8.GetString(captured).TrimStart(new[] { '\uFEFF' });
                _layoutHandler.SaveCapturedLayout(capturedString, name);
            }
        }

        /// <summary>
        /// Method that makes it possible to apply a layout
        /// </summary>
        /// <param name="layoutXml">Layout Xml string</param>
        private void ApplyLayout(string layoutXml)
        {
            // Encoding.UTF8.GetBytes emits no byte order mark, so this mirrors the stripped form
            // produced by CaptureLayout.
            using (var memoryStream = new MemoryStream(System.Text.Encoding.UTF8.GetBytes(layoutXml)))
            {
                LayoutControl.RestoreLayoutFromStream(memoryStream);
            }
        }

        #endregion

        #region Changed Flight Level popup stuff

        private void PopupChangeFlightLevel_IsVisibleChanged(object sender, System.Windows.DependencyPropertyChangedEventArgs e)
        {
            // Acts only on the hidden-to-visible transition; hiding the popup does nothing.
            if (((bool)e.OldValue == false) && ((bool)e.NewValue == true))
            {
                // Logical focus inside the popup is set at once. Keyboard focus is queued on the
                // dispatcher, so it runs after the current visibility change has been processed.
                FocusManager.SetFocusedElement(childWindowPopupChangeFlightLevel, txtPopupChangeFlightLevel_FlightLevelValue);
                this.Dispatcher.BeginInvoke(new System.Threading.ThreadStart(() =>
                    {
                        txtPopupChangeFlightLevel_FlightLevelValue.Focus();
                    }));
            }
        }

        #endregion

        #region Summary zoom

        /// <summary>
        /// Ignores messages whose sender is not a FlightViewModel. It stores the zoom in the
        /// application settings and saves them at once, so the value is written to the settings
        /// store when this message arrives.
        /// </summary>
        void saveSummaryViewZoom(FlightPlanningSaveSummaryViewZoomMessage message)
        {
            FlightViewModel viewModel = message.Sender as FlightViewModel;
            if (viewModel == null)
                return;

            Properties.Settings.Default.SummaryViewZoom = viewModel.SummaryZoomValue;
            Properties.Settings.Default.Save();
        }

        private void GuideItemsList_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // When SelectedItem differs from the item at SelectedIndex, SelectedItem is set to
            // that item. For example, with five items, SelectedIndex 2 and a different
            // SelectedItem, it becomes Items[2]. The count checks keep the index lookup in range.
            if (GuideItemsList.SelectedItem != null && GuideItemsList.Items.Count > 0 && GuideItemsList.Items.Count > GuideItemsList.SelectedIndex && GuideItemsList.SelectedItem != GuideItemsList.Items[GuideItemsList.SelectedIndex])
            {
                GuideItemsList.SelectedItem = GuideItemsList.Items[GuideItemsList.SelectedIndex];
            }
        }
        #endregion

        /// <summary>
        /// RemoveLayoutHandlers runs outside the try block. Failures in the remaining steps are
        /// only logged at debug level and are not rethrown.
        /// </summary>
        public void Dispose()
        {
            // Unsubscribe from layout handlers
            RemoveLayoutHandlers();


            try
            {
                // Unsubscribe from messenger
                Messenger.Default.Unregister(this);
                s_Log.Info("Unregistered messages");

                //Unsubscribes from events
                this.LostFocus -= FlightView_LostFocus;
                this.Loaded -= FlightView_Loaded;
                this.DataContextChanged -= FlightView_DataContextChanged;
                s_Log.Info("Events unsubscribed");

                //Clears all bindings on this view
                BindingOperations.ClearAllBindings(this);
                s_Log.Info("Bindings cleared");
            }
            catch (Exception ex)
            {
                s_Log.Debug("Error when disposing flight view", ex);
            }

        }

        /// <summary>
        /// This is where the flight view load up is completed. At this point we should be able to make use of the layout handler
        /// </summary>
        private void OnWindowLoaded(object sender, RoutedEventArgs e)
        {
            // The cast assumes DataContext is a FlightViewModel. Without a flight spec the method
            // returns before touching the layout handler or telemetry.
            CFlightDataController flightDataController = ((FlightViewModel)DataContext).FlightDataController;
            if (flightDataController?.FlightSpec == null)
                return;

            // Removing before adding keeps one subscription per instance even when Loaded fires
            // again for a recycled view.
            RemoveLayoutHandlers();
            //Adds layout handlers for this instance
            AddLayoutHandlers();

            //We only want this done once, the flight view is recycled and therefore so is the layout handler
            if (!_initialLayoutHasBeenSet)
            {
                //Sets the initial layout
                _layoutHandler.SetInitialLayout(ActualHeight, ActualWidth);
                _initialLayoutHasBeenSet = true;
            }

            
            // Records a "FlightViewLoaded" point with the current local time in the flight's
            // telemetry sequence, then stops that sequence.
            Telemetry.TrackTimeSequence(flightDataController.FlightSpec.TelemetryIdentifier, "FlightViewLoaded", flightDataController.User, DateTime.Now);
            Telemetry.StopTimeSequence(flightDataController.FlightSpec.TelemetryIdentifier);
        }

 #region thin wrapper to DispatcherObject

        /// <summary>
        /// Both wrappers pass the delegate and arguments straight to this control's Dispatcher.
        /// </summary>
        public System.Windows.Threading.DispatcherOperation BeginInvoke(Delegate del, object[] args = null)
        {
            return Dispatcher.BeginInvoke(del, args);
        }

        public object Invoke(Delegate del, object[] args = null)
        {
            return Dispatcher.Invoke(del, args);
        }

        #endregion
        
        void SummaryView_MouseDoubleClick(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            RestoreSummaryZoom();
        }

        /// <summary>
        /// Resetting the zoom value is left entirely to the view model; nothing happens without a
        /// FlightViewModel.
        /// </summary>
        void RestoreSummaryZoom()
        {
            FlightViewModel viewModel = this.DataContext as FlightViewModel;
            if (viewModel != null)
                viewModel.RestoreSummaryZoomValue();
        }

        void SummaryView_PreviewMouseWheel(object sender, System.Windows.Input.MouseWheelEventArgs e)
        {
            base.OnPreviewMouseWheel(e);
            // Zoom changes only while either Ctrl key is held. Each wheel event moves it by 0.1,
            // upward for a positive Delta and downward otherwise, so a zoom of 1.0 becomes 1.2
            // after two upward events.
            if ((Keyboard.IsKeyDown(Key.LeftCtrl)) || (Keyboard.IsKeyDown(Key.RightCtrl)))
            {
                FlightViewModel viewModel = this.DataContext as FlightViewModel;
                if (viewModel != null)
                    viewModel.SummaryZoomValue += e.Delta > 0 ? 0.1 : -0.1;

            }
        }
    }
}
