using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace SelnoTix.UIUtilities.ASMessageBox
{
    /// <summary>
    /// A modal message with a header, a large icon beside the text and a small icon in the title bar; OK closes it.
    /// </summary>
    public class ASMessageBox
    {
        public ImageSource ContentIcon { get; set; }

        /// <summary>The title bar's icon: an image source, or an Image whose source is taken.</summary>
        public object Icon { get; set; }

        public object Header { get; set; }

        public string Message { get; set; }

        public bool? ShowDialog()
        {
            var window = new Window { Title = Header?.ToString(), Icon = Icon as ImageSource ?? (Icon as Image)?.Source, SizeToContent = SizeToContent.WidthAndHeight, WindowStartupLocation = WindowStartupLocation.CenterOwner, ResizeMode = ResizeMode.NoResize };
            if (Application.Current != null && Application.Current.MainWindow != window)
            {
                window.Owner = Application.Current.MainWindow;
            }

            var ok = new Button { Content = "OK", IsDefault = true, IsCancel = true, MinWidth = 75, Margin = new Thickness(5), HorizontalAlignment = HorizontalAlignment.Right };
            ok.Click += (s, e) => window.DialogResult = true;
            var body = new StackPanel { Orientation = Orientation.Horizontal };
            if (ContentIcon != null)
            {
                body.Children.Add(new Image { Source = ContentIcon, Width = 48, Height = 48, Margin = new Thickness(5) });
            }

            body.Children.Add(new TextBlock { Text = Message, TextWrapping = TextWrapping.Wrap, MaxWidth = 400, Margin = new Thickness(5), VerticalAlignment = VerticalAlignment.Center });
            var panel = new StackPanel { Margin = new Thickness(10) };
            panel.Children.Add(body);
            panel.Children.Add(ok);
            window.Content = panel;
            return window.ShowDialog();
        }
    }
}
