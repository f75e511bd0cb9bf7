
/*
 * Accepts a cell that lists weekdays as distinct digits 1 to 7 in any order, such as 135 or 7162.
 * Empty text, non-numeric text, digits outside that range and repeated digits all fail with the
 * same message.
 */
namespace SelnoTix.DataEditor.ViewModel.Validation
{
    internal class DataEditorIsWeekdayListValidationRule : DataEditorValidationRule
    {
        public static string Key => "isweekdaylist";

        public override DataEditorItems.DataEditorValidationResult Validate(string value)
        {
            if (string.IsNullOrEmpty(value))
            {
                return CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidWeekdayList);
            }

            if (!Utility.ASStringUtility.StringExtensions.IsNumeric(value))
            {
                return CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidWeekdayList);
            }

            if (!IsWeekdayList(value))
            {
                return CreateErrorValidationResult(Strings.DataEditorValidationError_ValueIsNotAValidWeekdayList);
            }

            return CreateSuccessfulValidationResult();
        }

        private bool IsWeekdayList(string value)
        {
            // The dictionary only records which characters were already seen, and its count values
            // are never read; the char key is widened to its character code, which spots repeats
            // just as well.
            System.Collections.Generic.Dictionary<int, int> numericValueCount = new System.Collections.Generic.Dictionary<int, int>(7);
            foreach (char achar in value)
            {
                if (achar < '1' || achar > '7')
                {
                    return false;
                }

                // A repeated day fails at once, so 1121 is rejected on its second character; as a
                // result no list longer than seven characters can pass.
                if (numericValueCount.ContainsKey(achar))
                {
                    return false;
                }

                numericValueCount.Add(achar, 1);
            }

            return true;
        }
    }
}
