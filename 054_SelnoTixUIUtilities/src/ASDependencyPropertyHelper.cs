namespace SelnoTix.UIUtilities
{
    using System.Windows;

    /// <summary>
    /// Holds one value as a dependency property, so that it can take part in WPF's property system.
    /// </summary>
    public class ASDependencyPropertyHelper<T> : DependencyObject
    {
        public static readonly DependencyProperty ValueProperty =
            DependencyProperty.Register("Value", typeof(T), typeof(ASDependencyPropertyHelper<T>));

        public T Value
        {
            get { return (T)GetValue(ValueProperty); }
            set { SetValue(ValueProperty, value); }
        }
    }
}
