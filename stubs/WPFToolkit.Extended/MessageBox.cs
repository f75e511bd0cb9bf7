// Stand-in for the Extended WPF Toolkit's message box (Xceed.Wpf.Toolkit.MessageBox), which NuGet does not serve
// here: the one Show overload that 111 and 113 call (112 calls it under the toolkit's older namespace,
// Microsoft.Windows.Controls), handed on to WPF's own message box.
using System.Windows;

namespace Xceed.Wpf.Toolkit
{
    public static class MessageBox
    {
        public static MessageBoxResult Show(string messageText, string caption, MessageBoxButton button, MessageBoxImage icon)
            => System.Windows.MessageBox.Show(messageText, caption, button, icon);
    }
}

namespace Microsoft.Windows.Controls
{
    public static class MessageBox
    {
        public static MessageBoxResult Show(string messageText, string caption, MessageBoxButton button, MessageBoxImage icon)
            => System.Windows.MessageBox.Show(messageText, caption, button, icon);
    }
}
