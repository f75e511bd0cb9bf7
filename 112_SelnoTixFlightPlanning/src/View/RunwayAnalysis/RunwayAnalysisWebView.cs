/*
 * Dialog window hosting a web browser. It closes itself when page script calls the scripting
 * callback object or when a CloseMessage arrives through the MVVM Light messenger. The constructor
 * wires both paths, and the closing handler removes both registrations so the messenger and
 * browser stop referencing this window.
 */
using SelnoTix.FlightPlanning.View.Helper_classes;
using SelnoTix.FlightPlanningViewBaseClasses.Messages;
using GalaSoft.MvvmLight.Messaging;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.View.RunwayAnalysis
{
    /// <summary>
    /// Interaction logic for RunwayAnalysisWebView.xaml
    /// </summary>
    public partial class RunwayAnalysisWebView : Window
    {
        public RunwayAnalysisWebView()
        {
            InitializeComponent();

            // Make the callback object available
            var handler = new WebBrowserCallBackHandler();
            handler.CallBackEvent += HandlerOnCallBackEvent;
            RunwayAnalysisBrowser.ObjectForScripting = handler;

            // Register to close msg
            Messenger.Default.Register<CloseMessage>(this, HandleCloseMessage);
            Closing += OnClosing;
        }

        private void HandleCloseMessage(CloseMessage message)
        {
            // Only a Yes result counts as success; any other result sets the dialog result to
            // false. Setting DialogResult requires the window to have been opened with ShowDialog.
            DialogResult = message.Result == MessageResult.Yes;
            Close();
        }

        private void OnClosing(object sender, CancelEventArgs cancelEventArgs)
        {
            Messenger.Default.Unregister<CloseMessage>(this, HandleCloseMessage);
            // The cast expects ObjectForScripting to still be the handler assigned in the
            // constructor.
            var obj = (WebBrowserCallBackHandler)RunwayAnalysisBrowser.ObjectForScripting;
            obj.CallBackEvent -= HandlerOnCallBackEvent;
            RunwayAnalysisBrowser.ObjectForScripting = null;
        }

        private void HandlerOnCallBackEvent(string args)
        {
            // A script callback always closes with success, whatever args it passes.
            DialogResult = true;
            Close();
        }
    }
}
