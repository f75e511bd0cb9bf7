/*
 * Lets a view push a dependency property's value, read-only ones included, into its view model.
 * PushBindingManager attaches each PushBinding in the collection set on an element. Each binding
 * then writes the current value along its dotted Path on the DataContext at attach time, on every
 * value change and on every DataContext change.
 */
namespace SelnoTix.UIUtilities.Preview_Control
{
    using System;
    using System.Collections.ObjectModel;
    using System.ComponentModel;
    using System.Windows;

    /// <summary>
    /// Pushes the value of an element's property (also a read-only one such as IsVisible) into the
    /// property at Path of the element's DataContext, each time it changes.
    /// </summary>
    public class PushBinding
    {
        public string TargetProperty { get; set; }

        public PropertyPath Path { get; set; }

        internal void Attach(FrameworkElement element)
        {
            var descriptor = DependencyPropertyDescriptor.FromName(TargetProperty, element.GetType(), element.GetType());
            EventHandler push = (s, e) => Push(element, descriptor.GetValue(element));
            descriptor.AddValueChanged(element, push);
            // Pushing again when the DataContext changes gives a new view model the current value
            // at once, not only after the next change.
            element.DataContextChanged += (s, e) => push(s, EventArgs.Empty);
            push(element, EventArgs.Empty);
        }

        private void Push(FrameworkElement element, object value)
        {
            object source = element.DataContext;
            string[] names = Path.Path.Split('.');
            // Walks every segment but the last: for example, "PreviewItem.IsPreviewVisible" reads
            // DataContext.PreviewItem and then sets IsPreviewVisible on it; a null or unknown
            // segment ends the walk with nothing written.
            for (int i = 0; source != null && i < names.Length - 1; i++)
            {
                source = source.GetType().GetProperty(names[i])?.GetValue(source);
            }
            var property = source?.GetType().GetProperty(names[names.Length - 1]);
            // Read-only or missing target properties are skipped silently rather than throwing.
            if (property != null && property.CanWrite)
            {
                property.SetValue(source, value);
            }
        }
    }

    public class PushBindingCollection : Collection<PushBinding>
    {
        public PushBindingCollection(FrameworkElement element)
        {
            Element = element;
        }

        public FrameworkElement Element { get; private set; }
    }

    public static class PushBindingManager
    {
        public static readonly DependencyProperty PushBindingsProperty =
            DependencyProperty.RegisterAttached("PushBindings", typeof(PushBindingCollection), typeof(PushBindingManager),
                new PropertyMetadata(null, OnPushBindingsChanged));

        public static PushBindingCollection GetPushBindings(DependencyObject element)
        {
            return (PushBindingCollection)element.GetValue(PushBindingsProperty);
        }

        public static void SetPushBindings(DependencyObject element, PushBindingCollection value)
        {
            element.SetValue(PushBindingsProperty, value);
        }

        private static void OnPushBindingsChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            // Only bindings already in the collection when it is set are attached, and targets
            // that are not a FrameworkElement are ignored.
            if (d is FrameworkElement element && e.NewValue is PushBindingCollection bindings)
            {
                foreach (var binding in bindings)
                {
                    binding.Attach(element);
                }
            }
        }
    }
}
