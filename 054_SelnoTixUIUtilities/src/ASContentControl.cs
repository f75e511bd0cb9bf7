/*
 * Mirrors the read-only IsVisible state into a writable dependency property, BindableIsVisible, so
 * that visibility can take part in a binding. The constructor copies the current visibility once,
 * and after that each IsVisibleChanged event writes the new value into the property.
 */
namespace SelnoTix.UIUtilities
{
    using System.Windows;
    using System.Windows.Controls;

    public class ASContentControl : ContentControl
    {
        public ASContentControl()
            : base()
        {
            // Seeds the value because IsVisibleChanged reports only later changes, and the
            // metadata default of true may not match the real state.
            this.BindableIsVisible = this.IsVisible;
            this.IsVisibleChanged += this.ASContentControl_IsVisibleChanged;
        }

        public bool BindableIsVisible 
        {
             get
            {
                return (bool)this.GetValue(BindableIsVisibleProperty);
            }
            set
            {
                this.SetValue(BindableIsVisibleProperty, value);
            }
        }

        public static readonly DependencyProperty BindableIsVisibleProperty = DependencyProperty.Register("BindableIsVisible", typeof(bool), typeof(ASContentControl), new PropertyMetadata(true, BindableIsVisibleChanged));
        
        private void ASContentControl_IsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            this.BindableIsVisible = (bool)e.NewValue;
        }

        public static void BindableIsVisibleChanged(DependencyObject d, DependencyPropertyChangedEventArgs args)
        {
        }
    }
}
