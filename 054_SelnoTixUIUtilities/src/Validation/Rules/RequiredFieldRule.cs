/*
 * A rule that checks whether a control holds a value, chosen by the control's runtime type. Each
 * supported control maps to one check and returns a ControlValidationResult carrying the inherited
 * Message. Any other type throws.
 */
using SelnoTix.FlightPlanningViewBaseClasses.Interface;
using SelnoTix.FlightPlanningViewBaseClasses.Validation;
using Telerik.Windows.Controls;
using System;
using System.Windows.Controls;

namespace SelnoTix.UIUtilities.Validation.Rules
{
    public class RequiredFieldRule : ValidationRuleBase
    {
        public override IValidationResult Validate(object value)
        {
            // The type tests run in order and the first match wins, so a control matching several
            // listed types gets the earliest check.
            if (value is ASAircraftSelector.ASAircraftSelector aircraftSelector)
            {
                return new ControlValidationResult(aircraftSelector.SelectedItem != null,
                    Message);
            }
            if (value is ASAirportSelector2 asAirportSelector)
            {
                return new ControlValidationResult(
                    asAirportSelector.SelectedAirport != null, Message);
            }

            if (value is ASDatePicker asdatePicker)
            {
                // Date and time pickers pass only when a value is actually selected; any typed
                // text is not considered.
                return new ControlValidationResult(
                    asdatePicker.SelectedDate.HasValue, Message);
            }

            if (value is ASTimePicker asTimePicker)
            {
                return new ControlValidationResult(
                    asTimePicker.SelectedTime.HasValue, Message);
            }
            if (value is ASFLSelector.ASFLSelector asflSelector)
            {
                return new ControlValidationResult(
                    asflSelector.SelectedItem != null, Message);
            }

            // Text made only of whitespace counts as empty: "  " fails and " a " passes.
            if (value is TextBox textBox)
            {
                return new ControlValidationResult(
                    !string.IsNullOrWhiteSpace(textBox.Text), Message);
            }
            if (value is RadDateTimePicker radDateTimePicker)
            {
                return new ControlValidationResult(
                    radDateTimePicker.SelectedDate.HasValue, Message);
            }
            if (value is ComboBox cmb)
            {
                return new ControlValidationResult(cmb.SelectedItem != null, Message);
            }
            // A null value matches none of the patterns, so it also reaches this line, where
            // value.GetType() fails.
            throw new Exception(
                $"No implementation has been made for validating control of type: {value.GetType()}");
        }
    }
}
