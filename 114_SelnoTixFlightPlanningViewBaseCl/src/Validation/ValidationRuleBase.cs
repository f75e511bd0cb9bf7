/*
 * Abstract base for WPF validation rules that return IValidationResult instead of the WPF result
 * type.
 */
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using System;
using System.Globalization;
using System.Windows.Controls;

namespace SelnoTix.FlightPlanningViewBaseClasses.Validation
{
    public abstract class ValidationRuleBase : ValidationRule
    {
        public string Message { get; set; }

        /// <summary>
        /// The WPF override is obsolete and always returns null, so subclasses are meant to
        /// override Validate(object) instead.
        /// </summary>
        [Obsolete("Dont use this method. Must return IValidationResult, and this method does not")]
        public override ValidationResult Validate(object value, CultureInfo cultureInfo) { return null; }
        /// <summary>
        /// Returns null unless a subclass overrides it; callers must handle a null result.
        /// </summary>
        public virtual IValidationResult Validate(object value) { return null;  }
    }
}
