using System;
using System.Windows;
using System.Windows.Controls;

namespace SelnoTix.FlightPlanning.View.Helper_classes
{
    /// <summary>
    /// Utility class to bind the source property of a web browser
    /// See https://stackoverflow.com/questions/1307608/how-can-i-bind-to-the-source-property-of-a-wpf-webbrowser-control#1307701
    /// </summary>
    public static class WebBrowserUtility
    {
        /// <summary> 
        /// Bindable Source will store the source property of the WebBrowser.
        /// </summary> 
        public static readonly DependencyProperty BindableSourceProperty = DependencyProperty.RegisterAttached("BindableSource", typeof(string),
            typeof(WebBrowserUtility), new UIPropertyMetadata(null, BindableSourcePropertyChanged));


        /// <summary> 
        /// Gets the store value of the Property BindableSourceProperty.
        /// </summary> 
        /// <param name="obj"></param> 
        /// <returns></returns> 
        public static string GetBindableSource(DependencyObject obj)
        {
            // Get BindableSource value 
            return (string)obj.GetValue(BindableSourceProperty);
        }


        /// <summary> 
        /// Sets the value of the Property Bindable source.
        /// </summary> 
        /// <param name="obj"></param> 
        /// <param name="value"></param> 
        public static void SetBindableSource(DependencyObject obj, string value)
        {
            // Set the BindableSource property 
            obj.SetValue(BindableSourceProperty, value);
        }

        /// <summary> 
        /// Method is called when the value of teh BindableSource is changed.
        /// </summary> 
        /// <param name="o"></param> 
        /// <param name="e"></param> 
        public static void BindableSourcePropertyChanged(DependencyObject o, DependencyPropertyChangedEventArgs e)
        {
            // get the web browser
            WebBrowser browser = o as WebBrowser;

            // Check if browser is null
            if (browser is null)
            {
                // WebBrowser.Source is a plain CLR property, not a dependency property, so it
                // cannot be bound; this attached property forwards values to it. On any element
                // other than a WebBrowser, the value is stored but ignored. Below, a null or empty
                // string clears the Source. Any other string must parse as an absolute URI,
                // because new Uri throws for a relative or malformed one.
                return;
            }

            // Try to make a URI from the source
            string source = e.NewValue as string;

            // Assign the source to the web browser
            browser.Source = !String.IsNullOrEmpty(source) ? new System.Uri(source) : null;
        }
    }
}
