/*
 * Carries one ASErrorMessage to observers of the information, warning and critical events that
 * CInfoErrorController raises.
 */
using System;
using SelnoTix.Utility.ASErrorHandling;

namespace CErrorController.Events
{
    public class InfoErrorEventArgs : EventArgs
    {
        #region Constructor

        public InfoErrorEventArgs(ASErrorMessage msg)
        {
            Message = msg;
        }

        #endregion

        #region Properties

        public ASErrorMessage Message { get; set; }

        #endregion
    }
}
