/*
 * WPF value converter that picks an icon drawing for a message severity level from the
 * application's Graphics.xaml resource dictionary. Converting back throws, so it only suits
 * one-way bindings.
 */
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Data;
using System.Windows.Media;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.RouteEditor.ViewModel.Converters
{
    public class MessageSeverityLevelToIconConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The dictionary is loaded on every call, even before the value is checked.
            ResourceDictionary graphicsResourceDictionary = (ResourceDictionary) Application.LoadComponent(new Uri("/RouteEditor;component/Resources/Graphics.xaml", UriKind.Relative));

            // Null or any value that is not a SeverityLevel gives no icon.
            if (!(value is SeverityLevel severityLevel))
            {
                return null;
            }

            switch(severityLevel)
            {
                case SeverityLevel.Information:
                    return graphicsResourceDictionary["IconInformation"] as DrawingImage;
                case SeverityLevel.Warning:
                    return graphicsResourceDictionary["IconWarning"] as DrawingImage;
                // Every level other than Information and Warning shows the critical icon. A
                // resource that is not a DrawingImage yields null through the "as" cast.
                default:
                    return graphicsResourceDictionary["IconCritical"] as DrawingImage;
            }
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            throw new NotImplementedException();
        }
    }
}
