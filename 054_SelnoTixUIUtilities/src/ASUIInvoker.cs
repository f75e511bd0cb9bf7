/*
 * Runs delegates synchronously on the dispatcher of a given WPF element and casts the returned
 * object to the requested type. The static Invoke does the work. The instance methods use the
 * element stored by the constructor and pack one, two or three arguments into the array they pass
 * on.
 */
using System.Windows;
using System.Windows.Controls;

namespace SelnoTix.UIUtilities {
    public class ASUIInvoker<UIElementType> where UIElementType : FrameworkElement {
        public ASUIInvoker(UIElementType userControlElement) {
            m_UserControl = userControlElement;
        }
        public static ReturnType Invoke<ReturnType>(UIElementType control, System.Delegate method, object[] args = null) {
            control.Dispatcher.CheckAccess();
            // Dispatcher.Invoke blocks until the delegate has run on the element's thread. A null
            // result cast to a value-type ReturnType throws.
            return (ReturnType)control.Dispatcher.Invoke(method, args);
        }

        public ReturnType Invoke<ReturnType>(System.Delegate method,object[] args = null) {
            return Invoke<ReturnType>(m_UserControl, method, args);
        }
        public ReturnType Invoke1<ReturnType>(System.Delegate method, object singleArg) {
            object[] arg = new object[] { singleArg };
            return Invoke<ReturnType>(method, arg);
        }
        public ReturnType Invoke2<ReturnType>(System.Delegate method, object firstArg,object secondArg) {
            object[] arg = new object[] { firstArg, secondArg};
            return Invoke<ReturnType>(method, arg);
        }
        public ReturnType Invoke3<ReturnType>(System.Delegate method, object singleArg, object secondArg, object thirdArg) {
            object[] arg = new object[] { singleArg, secondArg, thirdArg };
            return Invoke<ReturnType>(method, arg);
        }

        private UIElementType m_UserControl;
    }
}
