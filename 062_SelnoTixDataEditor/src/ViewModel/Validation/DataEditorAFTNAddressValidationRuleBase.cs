/*
 * Accepts an AFTN address value when it is exactly eight characters long or is NOFILE in any
 * letter case. The single-value and list rules both call IsAFTNAddressIdentifier from their
 * Validate methods.
 */
using System;
using SelnoTix.NavigationDatabase.Route;

namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal abstract class DataEditorAFTNAddressValidationRuleBase : DataEditorValidationRule
    {
        public DataEditorAFTNAddressValidationRuleBase()
        {
            
        }

        private INavigationManager NavigationManager { get; }

        protected bool IsAFTNAddressIdentifier(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return false;
            }
            return IsValidAFTNAddress(value);
        }


        private bool IsValidAFTNAddress(string value)
        {
            // Only the length is tested for the eight-character form, so the characters themselves
            // are not examined.
            if(value.Length == 8)
            {
                return true;
            }
            if(value.Length == 6 && value.ToUpper().Equals(("NOFILE")))
            {
                return true;
            }
            return false;
        }
    }
}
