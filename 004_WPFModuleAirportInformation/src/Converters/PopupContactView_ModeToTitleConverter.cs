/*
 * Turns a popup mode into the contact popup's title text for a WPF binding: Add gives the
 * create-contact text, Edit gives the update-contact text, and anything else gives an empty
 * string.
 */
namespace WPFModule.AirportInformation.Converters
{
    using MvvmFoundation.PopupHandling.Enums;
    using System;
    using System.Globalization;
    using System.Windows.Data;
    using AirportInformation.Resources;

    /// <summary>
    /// 
    /// </summary>
    public class PopupContactView_ModeToTitleConverter : IValueConverter
    {
        /// <summary>
        /// 
        /// </summary>
        /// <param name="value"></param>
        /// <param name="targetType"></param>
        /// <param name="parameter"></param>
        /// <param name="culture"></param>
        /// <returns></returns>
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // A null value yields an empty title, so an unset binding shows nothing instead of
            // reaching the cast below.
            if (value == null) { return string.Empty; }

            // The cast unboxes the value as EPopupMode, so a boxed value of an unrelated type
            // throws InvalidCastException.
            if ((EPopupMode)value == EPopupMode.Add)
            {
                return LocalizedText.PopUpContactView_CreateContact;
            }
            else if ((EPopupMode)value == EPopupMode.Edit)
            {
                return LocalizedText.PopUpContactView_UpdateContact;
            }
            // Any other mode has no title.
            return string.Empty;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="value"></param>
        /// <param name="targetType"></param>
        /// <param name="parameter"></param>
        /// <param name="culture"></param>
        /// <returns></returns>
        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The binding is one-way only, and any value written back from the target converts to
            // null.
            return null;
        }
    }
}
