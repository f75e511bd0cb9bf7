/*
 * Converts between route field values and file text, and checks a specification's fields. Route
 * fields are found by reflection on ClsRouteListItem. Parse and Format apply the specification's
 * date order, date delimiter and decimal symbol in opposite directions, and DelimitedLine splits
 * and joins the values of a delimited line.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Text;
using SelnoTix.Domain.ASRoute.Entity;

namespace RouteImportExportUtility
{
    public static class ImportExportFieldHelper
    {
        /// <summary>
        /// Only properties of exactly these types qualify; an int? or decimal property, for
        /// instance, is left out.
        /// </summary>
        private static readonly Type[] s_FieldTypes = { typeof(string), typeof(int), typeof(double), typeof(DateTime), typeof(bool?) };

        /// <summary>The route's fields that a file can carry: its writable text, number, date and flag properties.</summary>
        public static IEnumerable<string> GetDestinationFieldNames(ClsRouteListItem route)
        {
            // Reads the runtime type of the instance, so a derived route type would add its own
            // properties.
            return route.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance)
                .Where(p => p.CanRead && p.CanWrite && s_FieldTypes.Contains(p.PropertyType))
                .Select(p => p.Name)
                .OrderBy(n => n)
                .ToList();
        }

        /// <summary>Empty when the fields can be used for the mode and format, else what is wrong.</summary>
        public static string ValidateFields(IEnumerable<IImportExportSpecificationField> fields, ImportExportType importExportType, FileFormats fileFormat)
        {
            var fieldList = (fields ?? Enumerable.Empty<IImportExportSpecificationField>()).ToList();
            if (!fieldList.Any())
            {
                return "The specification has no fields.";
            }

            var destinationFieldNames = GetDestinationFieldNames(new ClsRouteListItem()).ToList();
            var errors = new StringBuilder();
            // Names are compared case-sensitively; a field with no destination passes this check
            // and is judged only by the mode rules below.
            foreach (var field in fieldList.Where(f => !string.IsNullOrEmpty(f.DestinationFieldName) && !destinationFieldNames.Contains(f.DestinationFieldName)))
            {
                errors.AppendLine(string.Format("Field {0}: {1} is not a route field.", field.FieldName, field.DestinationFieldName));
            }
            // An import may leave columns unmapped but needs at least one mapped and no route
            // field filled twice; an export needs every field mapped, since each exported value is
            // read from its route field.
            if (importExportType == ImportExportType.Import)
            {
                foreach (var name in fieldList.Where(f => !string.IsNullOrEmpty(f.DestinationFieldName)).GroupBy(f => f.DestinationFieldName).Where(g => g.Count() > 1).Select(g => g.Key))
                {
                    errors.AppendLine(string.Format("The route field {0} is filled by more than one field.", name));
                }
                if (fieldList.All(f => string.IsNullOrEmpty(f.DestinationFieldName)))
                {
                    errors.AppendLine("No field is carried to a route field.");
                }
            }
            else if (fieldList.Any(f => string.IsNullOrEmpty(f.DestinationFieldName)))
            {
                errors.AppendLine("Every exported field needs its route field.");
            }
            if (fileFormat == FileFormats.FixedWidth)
            {
                // Fixed-width fields need Width above zero and Start at zero or more.
                foreach (var field in fieldList.Where(f => f.Width <= 0 || f.Start < 0))
                {
                    errors.AppendLine(string.Format("Field {0} needs a start and a width.", field.FieldName));
                }
            }
            // Each problem is one line; TrimEnd drops the last line break, so an empty result
            // means the fields passed.
            return errors.ToString().TrimEnd();
        }

        /// <summary>A route field's value as text in the specification's date and number style.</summary>
        internal static string Format(object value, ImportExportSpecificationBase specification)
        {
            switch (value)
            {
                case null:
                    return string.Empty;
                case DateTime date:
                    // DateTime.MinValue and any time on the last day DateTime can hold become
                    // empty text, the same empty text that Parse turns into MinValue.
                    return date == DateTime.MinValue || date.Date == DateTime.MaxValue.Date ? string.Empty : FormatDate(date, specification);
                case double number:
                    // For example 12.5 with DecimalSymbol "," is written 12,5.
                    return number.ToString(CultureInfo.InvariantCulture).Replace(".", specification.DecimalSymbol ?? ".");
                case bool flag:
                    // A bool? route value arrives boxed as bool, or as null when it has no value.
                    return flag ? "1" : "0";
                default:
                    return Convert.ToString(value, CultureInfo.InvariantCulture);
            }
        }

        /// <summary>Text of a file turned into the type of the route field.</summary>
        internal static object Parse(string text, Type type, ImportExportSpecificationBase specification)
        {
            // Surrounding spaces are removed first, which also covers padded fixed-width columns.
            text = (text ?? string.Empty).Trim();
            if (type == typeof(string))
            {
                return text;
            }
            if (text.Length == 0)
            {
                // Empty text gives MinValue for dates, null for the flag, and zero for int and
                // double.
                return type == typeof(DateTime) ? (object)DateTime.MinValue : type == typeof(bool?) ? null : Activator.CreateInstance(type);
            }
            if (type == typeof(int))
            {
                return int.Parse(text, CultureInfo.InvariantCulture);
            }
            if (type == typeof(double))
            {
                // The decimal symbol is swapped back to a point, so 12,5 with DecimalSymbol ","
                // reads as 12.5; malformed text throws FormatException.
                return double.Parse(text.Replace(specification.DecimalSymbol ?? ".", "."), CultureInfo.InvariantCulture);
            }
            if (type == typeof(bool?))
            {
                // Only 1 or true in any letter case is true; any other text is false.
                return text == "1" || text.Equals("true", StringComparison.OrdinalIgnoreCase);
            }
            // Any other type is read as a date that must match DateFormat exactly.
            return DateTime.ParseExact(text, DateFormat(specification), CultureInfo.InvariantCulture);
        }

        private static string FormatDate(DateTime date, ImportExportSpecificationBase specification)
        {
            return date.ToString(DateFormat(specification), CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Builds a custom format: for DayMonthYear with four-digit years, leading zeros and
        /// delimiter "-" it is dd'-'MM'-'yyyy; without leading zeros d and M are used, and with
        /// two-digit years yy.
        /// </summary>
        private static string DateFormat(ImportExportSpecificationBase specification)
        {
            string year = specification.FourDigitYears ? "yyyy" : "yy";
            string month = specification.LeadingZerosInDates ? "MM" : "M";
            string day = specification.LeadingZerosInDates ? "dd" : "d";
            string delimiter = specification.DateDelimiter ?? string.Empty;
            var parts = specification.DateOrder == DateOrders.DayMonthYear ? new[] { day, month, year }
                : specification.DateOrder == DateOrders.MonthDayYear ? new[] { month, day, year }
                : new[] { year, month, day };
            // The delimiter is quoted so format characters in it are taken literally; an empty
            // delimiter joins the parts with nothing between them.
            return string.Join(delimiter.Length == 0 ? string.Empty : "'" + delimiter + "'", parts);
        }
    }

    /// <summary>A line of a delimited file split into and joined from its values, text qualifiers removed and added.</summary>
    internal static class DelimitedLine
    {
        public static string[] Split(string line, ImportExportSpecificationBase specification)
        {
            char delimiter = specification.FieldDelimiter.Description()[0];
            string qualifier = specification.TextQualifier.Description();
            var values = new List<string>();
            var current = new StringBuilder();
            bool quoted = false;
            // Each qualifier character flips quoted and is dropped; a delimiter inside quotes
            // stays in the value. With Comma and DoubleQuote, "a,b",c splits into a,b and c.
            foreach (char c in line)
            {
                if (qualifier.Length > 0 && c == qualifier[0])
                {
                    quoted = !quoted;
                }
                else if (c == delimiter && !quoted)
                {
                    values.Add(current.ToString());
                    current.Clear();
                }
                else
                {
                    current.Append(c);
                }
            }
            // The last value is always added, so an empty line gives one empty value and a
            // trailing delimiter an extra empty one.
            values.Add(current.ToString());
            return values.ToArray();
        }

        public static string Join(IEnumerable<string> values, ImportExportSpecificationBase specification)
        {
            string qualifier = specification.TextQualifier.Description();
            // Every value, numbers included, is wrapped in the qualifier; with None it is left
            // bare.
            return string.Join(specification.FieldDelimiter.Description(), values.Select(v => qualifier + v + qualifier));
        }
    }
}
