/*
 * Shows a risk assessment page in a browser control and closes the window with a dialog result.
 * The result comes either from a script callback on the page or from a CloseMessage sent through
 * the messenger. On closing, both links are removed and the scripting object is cleared.
 */
#region

using System.ComponentModel;
using SelnoTix.FlightPlanning.View.Helper_classes;
using GalaSoft.MvvmLight.Messaging;
using SelnoTix.FlightPlanningViewBaseClasses.Messages;
using System.Windows;
using System.Windows.Controls;

#endregion

namespace SelnoTix.FlightPlanning.View
{
    /// <summary>
    ///     Interaction logic for RiskAssessmentWebView.xaml
    /// </summary>
    public partial class RiskAssessmentWebView
    {
        public RiskAssessmentWebView()
        {
            this.InitializeComponent();

            var webBrowserCallBackHandler = new WebBrowserCallBackHandler();
            webBrowserCallBackHandler.CallBackEvent += HandlerOnCallBackEvent;
            // Script on the loaded page reaches the handler through window.external, which raises
            // CallBackEvent.
            RiskAssessmentBrowser.ObjectForScripting = webBrowserCallBackHandler;
            Messenger.Default.Register<CloseMessage>(this,
                HandleCloseMessage);
            Closing += OnClosing;
        }

        private void HandleCloseMessage(CloseMessage message)
        {
            // Only a Yes result counts as true; any other result sets false.
            this.DialogResult = message.Result == MessageResult.Yes;
            this.Close();
        }

        private void OnClosing(object sender, CancelEventArgs cancelEventArgs)
        {
            Messenger.Default.Unregister<CloseMessage>(
                this,
                HandleCloseMessage);
            ((WebBrowserCallBackHandler)RiskAssessmentBrowser.ObjectForScripting).CallBackEvent -= HandlerOnCallBackEvent;
            RiskAssessmentBrowser.ObjectForScripting = null;
        }

        private void HandlerOnCallBackEvent(string args)
        {
            // The callback's argument is ignored, so any call from the page is taken as
            // acceptance.
            this.DialogResult = true;
            this.Close();
        }
    }
}
