/*
 * Validates a list of email addresses. ListHelper.GetValueList splits the value, and every item
 * must match the base class email pattern; the first mismatch ends the loop. Null or empty input
 * fails before splitting. Any exception is logged at debug level and returned as an error result
 * carrying its message.
 */
using System;
using SelnoTix.DataEditor.Helpers;
using SelnoTix.DataEditor.ViewModel.DataEditorItems;
using SelnoTix.Utility.ASErrorHandling;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal class DataEditorIsValidEmailListValidationRule : DataEditorEmailValidationRuleBase
    {
        public static string Key => "isvalidemaillist";

        public override DataEditorValidationResult Validate(string value)
        {
            try
            {
                return IsListOfEmailAddresses(value)
                    ? CreateSuccessfulValidationResult()
                    : CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidEmail);
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(DataEditorIsValidEmailListValidationRule))
                    .Debug($@"Error occurred validating email value: {value}{Environment.NewLine}{ex}");
                return CreateErrorValidationResult(ex.Message);
            }
        }

        private bool IsListOfEmailAddresses(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return false;
            }

            var valueList = ListHelper.GetValueList(value);
            foreach (var valueEmail in valueList)
            {
                // Each item is matched as given, and the pattern is anchored at both ends, so an
                // item that still carries spaces fails.
                if (!IsValidEmailAddress(valueEmail))
                {
                    return false;
                }
            }
            return true;
        }
    }
}
