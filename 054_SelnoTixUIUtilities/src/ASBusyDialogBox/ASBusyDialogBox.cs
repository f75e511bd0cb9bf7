using System.Windows;
using System.Windows.Controls;

namespace SelnoTix.UIUtilities.ASBusyDialogBox
{
    /// <summary>
    /// A small modal window that shows a busy message under its title; the owner hides it when the
    /// work is done.
    /// </summary>
    public class ASBusyDialogBox : Window
    {
        private readonly TextBlock m_Message = new TextBlock { TextWrapping = TextWrapping.Wrap, Margin = new Thickness(15) };

        public ASBusyDialogBox()
        {
            Width = 350;
            SizeToContent = SizeToContent.Height;
            ResizeMode = ResizeMode.NoResize;
            WindowStartupLocation = WindowStartupLocation.CenterOwner;
            Content = m_Message;
        }

        public string Message
        {
            get { return m_Message.Text; }
            set { m_Message.Text = value; }
        }
    }
}
