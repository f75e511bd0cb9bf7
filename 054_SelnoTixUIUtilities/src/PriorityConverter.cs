/*
 * One-way converter that turns a boolean into a header string. True gives PriorityHeader and false
 * gives the non-priority header, with AdditionalPriorityHeaderText appended in both cases.
 */
namespace SelnoTix.UIUtilities
{
    using System;
    using System.Globalization;
    using System.Windows.Data;

    public class PriorityConverter : IValueConverter
    {
        private string m_priorityHeader;

        private string m_NonPriorityHeader;

        private string m_AdditionalPriorityHeaderText;

        public PriorityConverter(string nonPriorityHeader, string additionalPriorityHeaderText)
        {
            this.m_NonPriorityHeader = nonPriorityHeader;
            this.m_AdditionalPriorityHeaderText = additionalPriorityHeaderText;
            // PriorityHeader starts as a fixed English text, and its setter can replace it.
            this.m_priorityHeader = "Priority list";
        }

        public string PriorityHeader
        {
            get
            {
                return this.m_priorityHeader;
            }
            set
            {
                this.m_priorityHeader = value;
            }
        }

        public string AdditionalPriorityHeaderText
        {
            get
            {
                return this.m_AdditionalPriorityHeaderText;
            }
            set
            {
                this.m_AdditionalPriorityHeaderText = value;
            }
        }


        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // The value must be a boolean; a null or non-boolean value makes the cast throw.
            // Example: with a non-priority header "Items" and extra text " (3)", false gives
            // "Items (3)".
            if ((bool)value)
            {
                return this.m_priorityHeader + this.m_AdditionalPriorityHeaderText;
            }
            else
            {
                return this.m_NonPriorityHeader + this.m_AdditionalPriorityHeaderText;
            }
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // Converting back is not supported, so bindings that use this converter must not write
            // back to their source.
            throw new NotImplementedException();
        }
    }
}
