/*
 * A WPF ValidationResult that also implements IValidationResult, so one object can serve WPF
 * bindings and IValidationResult callers. The interface members only forward to the base IsValid
 * and ErrorContent.
 */
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using System.Windows.Controls;

namespace SelnoTix.FlightPlanningViewBaseClasses.Validation
{
    public class ControlValidationResult : ValidationResult, IValidationResult
    {
        public ControlValidationResult(bool isValid, object errorContent) : base(isValid, errorContent)
        {
        }

        object IValidationResult.ErrorContent => ErrorContent;
        bool IValidationResult.IsValid => IsValid;
    }
}
