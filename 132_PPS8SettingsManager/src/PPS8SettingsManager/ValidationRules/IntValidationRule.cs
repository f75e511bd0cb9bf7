using System.Globalization;
using System.Windows.Controls;

namespace PPS8SettingsManager.ValidationRules
{
    /// <summary>
    /// Validation for integer values.
    /// </summary>
    public class IntValidationRule : ValidationRule
    {
        /// <summary>
        /// Gets or sets whether or not the value can be empty.
        /// </summary>
        public bool AllowEmptyValue { get; set; }

        /// <summary>
        /// Gets or sets the property name associated with the item being validated.
        /// </summary>
        public string PropertyName { get; set; }

        /// <summary>
        /// Validate the value being passed in for this column.
        /// </summary>
        /// <param name="value">
        /// The value to be validated.
        /// </param>
        /// <param name="cultureInfo">
        /// Culture-specific formatting information.
        /// </param>
        /// <returns>
        /// Result of the validation.
        /// </returns>
        public override ValidationResult Validate(object value, CultureInfo cultureInfo)
        {
            // Only the parse result matters; the parsed number is not checked against any range.
            int intValue = -1;
            // A non-string value becomes null and is treated as empty, so it passes when
            // AllowEmptyValue is set.
            string item = value as string;
            if (AllowEmptyValue && string.IsNullOrEmpty(item))
            {
                return new ValidationResult(true, null);
            }

            if(string.IsNullOrEmpty(item) && !AllowEmptyValue)
                return new ValidationResult(false, string.Format("The {0} is empty.", PropertyName));

            // Parsing uses the current culture, not the supplied cultureInfo; values outside the
            // int range fail as non-numeric.
            if (!int.TryParse(item, out intValue))
                return new ValidationResult(false, string.Format("The {0} must be numeric.", PropertyName));

            return new ValidationResult(true, null);
        }
    }
}
