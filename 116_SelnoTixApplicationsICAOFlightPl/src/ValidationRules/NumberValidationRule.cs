/*
 * Range-checks an integer field whose error text names the field through EntityName, reusing the
 * shared integer-range validation.
 */
namespace SelnoTix.Applications.ICAOFlightPlanningLite.ValidationRules
{
    public class NumberValidationRule : IntRangeValidationRule
    {
        public string EntityName { get; set; }

        public override string GetEmptyInputErrorMsg() => ErrorStrings.ERROR_EMPTY_NUMBER_STRING;

        public override string GetParseIntErrorMsg() => ErrorStrings.ERROR_PARSE_NUMBER_STRING;

        /// <summary>
        /// The base appends the bounds, so with Min 0 and Max 9 the result reads "The
        /// &lt;EntityName&gt; must be an integer between: 0-9.".
        /// </summary>
        public override string GetInvalidIntErrorMsg()
        {
            return IsErrorMsgWrapped ?
            $"The {EntityName} must be\nan integer between":
            $"The {EntityName} must be an integer between";
        }
    }
}
