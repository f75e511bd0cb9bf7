using System.Text.RegularExpressions;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal abstract class DataEditorEmailValidationRuleBase : DataEditorValidationRule
    {
        private const string EmailPattern = @"^([\w\.\-]+)@([\w\-]+)((\.(\w){2,3})+)$";

        protected bool IsValidEmailAddress(string value)
        {
            return Regex.IsMatch(value, EmailPattern);
        }
    }
}
