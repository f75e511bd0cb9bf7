/*
 * Bundles what a dialog needs: title, message, optional additional text with its scrolling,
 * severity, buttons, width, an arbitrary data object, and a callback that receives the user's
 * choice.
 */
using System;

namespace SelnoTix.Controller.FlightDataController
{
    public class ShowDialogEventArgs : EventArgs
    {
        public Action<UserInteractionResults> CallBack;
        public object Data;
        public string Message;
        public string Title;
        public string AdditionalInfo;
        public bool AdditionalInfoIsReadOnly;
        public System.Windows.Controls.ScrollBarVisibility AdditionalInfoVerScrollBarVisibility;
        public Utility.ASErrorHandling.SeverityLevel Severity;
        public GeneralWarningDialogButtons Buttons;
        public int Width;
    }
}
