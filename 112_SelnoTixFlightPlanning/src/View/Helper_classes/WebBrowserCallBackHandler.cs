using System.Runtime.InteropServices;

namespace SelnoTix.FlightPlanning.View.Helper_classes
{
    /// <summary>
/// WebBrowserCallBackHandler 
/// Helper class for exposing callback to javascript on the webpages.
/// No Init() needed Just add an eventhandler to expose callback to javascript
/// Note that for security reasons, cant expose .dll path so placing this
/// dll in to javascript's libary path makes recompilation tedious.
/// Ignore the "ComVisible attribute can be accessible by COM" comments.
/// </summary>
    [ComVisible(true)]
    public class WebBrowserCallBackHandler
    {
        /// <summary>
        /// Subscribers receive the string exactly as the page script passed it.
        /// </summary>
        public delegate void CallBackDelegate(string args);
        public event CallBackDelegate CallBackEvent;

        /// <summary>
        /// Page script calls this method. If no handler is attached, the call does nothing.
        /// </summary>
        public void AsCallBack(string args)
        {
            if (CallBackEvent != null)
            {
                CallBackEvent(args);
            }
        }
    }
}
