/*
 * The base for rules that check text holding a measurement in unit type T. Validate gets the text,
 * fails empty input outright, and otherwise returns the result of the subclass's validateMeasure.
 */
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.FlightPlanningViewBaseClasses.Validation;
using SelnoTix.Utility.ASUnits;
using System;
using System.Windows.Controls;

namespace SelnoTix.UIUtilities.Validation.Rules
{
    public abstract class UnitRule<T> : ValidationRuleBase where T : IUnit
    {
        protected abstract bool validateMeasure(string textValue);

        public override IValidationResult Validate(object value)
        {
            var textValue = getTextValue(value);
            // Only null or empty text fails here; whitespace such as " " is still passed to
            // validateMeasure.
            if (string.IsNullOrEmpty(textValue))
            {
                return new ControlValidationResult(false, Message);
            }
            else
            {
                return new ControlValidationResult(validateMeasure(textValue), Message);
            }
        }

        /// <summary>
        /// By default only a TextBox is read, and any other value gives an empty string and so
        /// fails; override this to support other controls.
        /// </summary>
        protected virtual String getTextValue(Object value)
        {
            if (value is TextBox txtBox)
            {
                return txtBox.Text;
            }

            return "";
        }
    }
}
