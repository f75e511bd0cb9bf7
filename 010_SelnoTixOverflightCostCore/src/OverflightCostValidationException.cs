/*
 * Validation failures for overflight cost input, built only through internal factory methods that
 * put the offending parameter, FIR or value into the message.
 */
using System;

namespace SelnoTix.OverflightCost.Core
{
    public class OverflightCostValidationException : OverflightCostException
    {
        /// <summary>
        /// Private constructor, so instances come only from the factories below.
        /// </summary>
        OverflightCostValidationException(string message, Exception innerException = null)
            : base(message, innerException)
        {
        }

        /// <summary>
        /// Reports a new parameter whose value is already covered by an existing parameter's
        /// definition code.
        /// </summary>
        internal static OverflightCostValidationException DuplicateParameter(Parameter existingParameter, Parameter newParameter) =>
            new OverflightCostValidationException($"Duplicate parameter! {newParameter.Code} is a duplicate of the value for {existingParameter.DefinitionCode} covered by {existingParameter.Code}.");

        internal static OverflightCostValidationException InvalidFIR(string fir) =>
            new OverflightCostValidationException($"The value of '{fir}' is not considered a valid identification of a FIR");

        /// <summary>
        /// A null value shows as empty text in the message.
        /// </summary>
        internal static OverflightCostValidationException InvalidDataType(Parameter parameter, object value) =>
            new OverflightCostValidationException($"The value of '{value?.ToString() ?? string.Empty}' does not match the data type of the parameter {parameter.Code}");
    }
}
