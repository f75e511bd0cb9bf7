// Stand-in for the Extended WPF Toolkit (assembly WPFToolkit.Extended), which NuGet does not serve
// here: the controls and members that the suite uses, each a plain subclass of a WPF control.
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://schemas.microsoft.com/winfx/2006/xaml/presentation/toolkit/extended", "Microsoft.Windows.Controls")]

namespace Microsoft.Windows.Controls
{
    public enum WindowState
    {
        Closed,
        Open
    }

    /// <summary>
    /// A window shown inside its parent: visible while Open; closing raises Closed.
    /// </summary>
    public class ChildWindow : ContentControl
    {
        public static readonly DependencyProperty CaptionProperty =
            DependencyProperty.Register("Caption", typeof(object), typeof(ChildWindow));

        public static readonly DependencyProperty IsModalProperty =
            DependencyProperty.Register("IsModal", typeof(bool), typeof(ChildWindow));

        public static readonly DependencyProperty WindowStateProperty =
            DependencyProperty.Register("WindowState", typeof(WindowState), typeof(ChildWindow),
                new PropertyMetadata(WindowState.Closed, OnWindowStateChanged));

        public ChildWindow()
        {
            Visibility = Visibility.Collapsed;
        }

        public event EventHandler Closed;

        public object Caption
        {
            get { return GetValue(CaptionProperty); }
            set { SetValue(CaptionProperty, value); }
        }

        public bool IsModal
        {
            get { return (bool)GetValue(IsModalProperty); }
            set { SetValue(IsModalProperty, value); }
        }

        public WindowState WindowState
        {
            get { return (WindowState)GetValue(WindowStateProperty); }
            set { SetValue(WindowStateProperty, value); }
        }

        private static void OnWindowStateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var window = (ChildWindow)d;
            if ((WindowState)e.NewValue == WindowState.Open)
            {
                window.Visibility = Visibility.Visible;
            }
            else
            {
                window.Visibility = Visibility.Collapsed;
                window.Closed?.Invoke(window, EventArgs.Empty);
            }
        }
    }

    /// <summary>
    /// A text box that shows its Watermark while empty.
    /// </summary>
    public class WatermarkTextBox : TextBox
    {
        public static readonly DependencyProperty WatermarkProperty =
            DependencyProperty.Register("Watermark", typeof(object), typeof(WatermarkTextBox));

        public object Watermark
        {
            get { return GetValue(WatermarkProperty); }
            set { SetValue(WatermarkProperty, value); }
        }
    }

    /// <summary>
    /// A text box for a whole number; the number typed is its Value.
    /// </summary>
    public class IntegerUpDown : TextBox
    {
        public static readonly DependencyProperty ValueProperty =
            DependencyProperty.Register("Value", typeof(int?), typeof(IntegerUpDown),
                new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, OnValueChanged));

        private string _oldText = string.Empty;

        public int? Value
        {
            get { return (int?)GetValue(ValueProperty); }
            set { SetValue(ValueProperty, value); }
        }

        protected override void OnTextChanged(TextChangedEventArgs e)
        {
            base.OnTextChanged(e);
            string oldText = _oldText;
            _oldText = Text;
            int value;
            Value = int.TryParse(Text, out value) ? value : (int?)null;
            OnTextChanged(oldText, Text);
        }

        /// <summary>
        /// A value set from outside is shown, unless the text already reads as that number.
        /// </summary>
        private static void OnValueChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var upDown = (IntegerUpDown)d;
            int typed;
            int? shown = int.TryParse(upDown.Text, out typed) ? typed : (int?)null;
            if (shown != (int?)e.NewValue)
            {
                upDown.Text = e.NewValue?.ToString() ?? string.Empty;
            }
        }

        protected virtual void OnTextChanged(string oldValue, string newValue)
        {
        }
    }
}
