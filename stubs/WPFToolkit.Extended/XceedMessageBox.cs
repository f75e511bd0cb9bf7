// Stand-in for the Extended WPF Toolkit's message box (Xceed.Wpf.Toolkit.MessageBox), which NuGet does
// not serve here: it hands on to WPF's own MessageBox.
using System.Windows;

namespace Xceed.Wpf.Toolkit
{
    public static class MessageBox
    {
        public static MessageBoxResult Show(string messageText, string caption, MessageBoxButton button, MessageBoxImage icon)
        {
            return System.Windows.MessageBox.Show(messageText, caption, button, icon);
        }
    }
}
