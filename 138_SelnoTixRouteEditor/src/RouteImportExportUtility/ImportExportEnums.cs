/*
 * Option values of a route import or export specification; the Description attributes hold the
 * literal text the code uses, read back through the Description extension method.
 */
using System;
using System.ComponentModel;

namespace RouteImportExportUtility
{
    public enum ImportExportType
    {
        Import,
        Export
    }

    public enum FileFormats
    {
        Delimited,
        FixedWidth
    }

    public enum FieldDelimiters
    {
        /// <summary>
        /// DelimitedLine splits on the first character of the description and joins with the whole
        /// text.
        /// </summary>
        [Description(",")] Comma,
        [Description(";")] Semicolon,
        [Description("\t")] Tab,
        [Description(" ")] Space
    }

    public enum TextQualifiers
    {
        [Description("\"")] DoubleQuote,
        [Description("'")] SingleQuote,
        /// <summary>
        /// The empty description means no character toggles quoting on split and nothing wraps
        /// values on join.
        /// </summary>
        [Description("")] None
    }

    public enum DateOrders
    {
        YearMonthDay,
        DayMonthYear,
        MonthDayYear
    }

    public enum DataTypes
    {
        Text,
        Number,
        Date
    }

    public enum ImportExportFileFilters
    {
        [Description("Route import specifications (*.ris)|*.ris")] AllImportSpecifications,
        [Description("Route export specifications (*.res)|*.res")] AllExportSpecifications
    }

    public enum ImportExportFileExtensions
    {
        /// <summary>
        /// Repositories search the route folder for "*" plus this text.
        /// </summary>
        [Description(".ris")] AllImportSpecifications,
        [Description(".res")] AllExportSpecifications
    }

    public static class EnumDescriptionExtensions
    {
        /// <summary>The text of the value's Description attribute, else its name.</summary>
        public static string Description(this Enum value)
        {
            // A value with no named member, such as a cast number, gives no field here, so its
            // ToString text is returned.
            var member = value.GetType().GetField(value.ToString());
            var attribute = member == null ? null : (DescriptionAttribute)Attribute.GetCustomAttribute(member, typeof(DescriptionAttribute));
            return attribute != null ? attribute.Description : value.ToString();
        }
    }
}

namespace RouteImportExportUtility.Annotations
{
    /// <summary>Marks a method that raises PropertyChanged for the property named by its argument.</summary>
    [AttributeUsage(AttributeTargets.Method)]
    public sealed class NotifyPropertyChangedInvocatorAttribute : Attribute
    {
    }
}
