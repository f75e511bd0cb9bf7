/*
 * Main ribbon window. It sets the DevExpress and Telerik themes, binds Ctrl+N to creating a flight
 * plan, and shows or hides a modal busy dialog in response to BusyBoxMessage sent through MVVM
 * Light's Messenger. On load it sizes the window icon and opens a draft flight if one was
 * requested through an application property. On closing it lets the view model cancel. The Ctrl+N
 * and load handlers cast DataContext to MainViewModel directly.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Input;
using Telerik.Windows.Controls;
using System.Windows.Controls;
using SelnoTix.UIUtilities.ASBusyDialogBox;
using GalaSoft.MvvmLight.Messaging;
using FlightPlanningSystem.Messages;
using DevExpress.Xpf.Core;

namespace FlightPlanningSystem
{
    /// <summary>
    /// The main window class
    /// </summary>
    public partial class MainWindow : RadRibbonWindow
    {
        /// <summary>
        /// Prevents a second ShowDialog call while the dialog is already open; cleared when a hide
        /// message arrives.
        /// </summary>
        private bool m_isShowingBusyWindow = false;
    
        private ASBusyDialogBox busyDialogBox = null;

        /// <summary>
        /// Main window constructor
        /// </summary>
        public MainWindow()
        {
            // Themes are set before InitializeComponent, so the controls it creates are built with
            // them in place.
            DevExpress.Xpf.Core.ApplicationThemeHelper.ApplicationThemeName = DevExpress.Xpf.Core.Theme.Office2007BlackName;
            Telerik.Windows.Controls.StyleManager.ApplicationTheme = new SummerTheme();

            InitializeComponent();

            //binding the ctrl+n shortcut to the command.
            var inputGesture = new KeyGesture(Key.N, ModifierKeys.Control);
            // The gesture is added to the application-wide ApplicationCommands.New, not only to
            // this window.
            ApplicationCommands.New.InputGestures.Add(inputGesture);
            var binding = new CommandBinding(ApplicationCommands.New);
            binding.Executed += (o, e) =>
                {
                    ((ViewModel.MainViewModel)DataContext).CreateNewFlightPlan();
                };
            this.CommandBindings.Add(binding);
            Loaded += MainWindow_Loaded;

            // Every BusyBoxMessage reaches updateBusyBoxMessage, whichever thread sends it.
            Messenger.Default.Register<BusyBoxMessage>(this, updateBusyBoxMessage);
        }

        private void setBusyBoxDialogStatus(BusyBoxMessage msg)
        {
            if (msg.ShouldShow)
            {
                // The dialog is created once and reused; later messages only change its title and
                // message.
                if (busyDialogBox == null)
                {
                    busyDialogBox = new ASBusyDialogBox();
                    busyDialogBox.Owner = this;
                }
                busyDialogBox.Title = msg.Title;
                busyDialogBox.Message = msg.Message;

                if (!m_isShowingBusyWindow)
                {
                    m_isShowingBusyWindow = true;
                    // ShowDialog runs a nested message loop, so busy messages posted later through
                    // the Dispatcher are still processed while it is open.
                    busyDialogBox.ShowDialog();
                }
            }
            else
            {
                // Hidden rather than closed, so the same dialog can be shown again.
                if (busyDialogBox != null)
                    busyDialogBox.Hide();

                m_isShowingBusyWindow = false;
            }
        }

        // Make sure busy dialog is always shown in the UI thread
        private void updateBusyBoxMessage(SelnoTix.FlightPlanningViewBaseClasses.Interface.IMessage msg)
        {
            // A direct cast, so any other message type arriving here throws InvalidCastException.
            BusyBoxMessage busyMsg = (BusyBoxMessage)msg;

            Action uiAction = () =>
            {
                setBusyBoxDialogStatus(busyMsg);
            };

            // BeginInvoke queues the work without waiting, so the sender returns at once.
            Dispatcher.BeginInvoke(uiAction);
        }

        private void MainWindow_Loaded(object sender, RoutedEventArgs e)
        {
            // set iconsize
            var img = this.ChildrenOfType<Image>().FirstOrDefault(x => x.Name == "PART_Icon");
            // Only the PART_Icon image found among the window's children is resized; if none
            // exists the step is skipped.
            if (img != null)
            {
                // idealy 16,16
                img.Width = 16;
                img.Height = 16;
            }

            // The draft path is read from Application.Current.Properties, so it must be set there
            // before the window loads.
            if (Application.Current.Properties["DraftFlightOpenPath"] != null)
            {
                // open flight
                var filepath = Application.Current.Properties["DraftFlightOpenPath"].ToString();
                ((ViewModel.MainViewModel)DataContext).OpenDraftFlight(filepath);
            }
        }


        /// <summary>
        /// Cancels the close operation if the view model is dirty and the user decides to cancel the operation.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.ComponentModel.CancelEventArgs"/> instance containing the event data.</param>
        private void MainWindow_OnClosing(object sender, CancelEventArgs e)
        {
            // An as-cast, so a missing or different DataContext lets the window close.
            var viewModel = DataContext as ViewModel.MainViewModel;
            if (viewModel == null)
            {
                return;
            }
            // OnClosing runs before CanClose is read, so it can decide whether CanClose is true.
            viewModel.OnClosing();
            if (!viewModel.CanClose)
            {
                e.Cancel = true;
            }
        }
    }
}
