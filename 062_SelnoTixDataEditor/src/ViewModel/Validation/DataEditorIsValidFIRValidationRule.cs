/*
 * Validates one FIR identifier with no wildcard handling. It must be four characters long and
 * equal, case-sensitively, the identifier of some airspace in the navigation repository.
 * Exceptions are logged with the value at debug level and returned as an error result carrying
 * their message.
 */
using System;
using SelnoTix.DataEditor.ViewModel.DataEditorItems;
using SelnoTix.Utility.ASErrorHandling;
using SelnoTix.NavigationDatabase.Route;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal class DataEditorIsValidFIRValidationRule : DataEditorFIRValidationRuleBase
    {

        public static string Key => "isvalidfir";


        public DataEditorIsValidFIRValidationRule(INavigationManager navigationManager) : base(navigationManager) { }


        public override DataEditorValidationResult Validate(string value)
        {
            try
            {
                return IsFIRIdentifier(value)
                ? CreateSuccessfulValidationResult()
                : CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidFIRIdentifier);
            }
            catch (Exception ex)
            {
                ASLogManager.Instance.GetLogger(typeof(DataEditorIsValidFIRValidationRule))
                    .Debug($@"Error occurred validating FIR value: {value}{Environment.NewLine}{ex}");
                return CreateErrorValidationResult(ex.Message);
            }
        }
    }
}
