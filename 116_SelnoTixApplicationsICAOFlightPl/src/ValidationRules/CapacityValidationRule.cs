/*
 * Supplies the capacity error texts to the shared integer-range check, which does all parsing and
 * range testing.
 */
namespace SelnoTix.Applications.ICAOFlightPlanningLite.ValidationRules
{
    public class CapacityValidationRule : IntRangeValidationRule
    {
        public override string GetEmptyInputErrorMsg() => ErrorStrings.ERROR_EMPTY_CAPACITY_STRING;

        public override string GetParseIntErrorMsg() => ErrorStrings.ERROR_PARSE_CAPACITY_STRING;

        /// <summary>
        /// The base class appends ": Min-Max." to this text, so the wrapped variant only changes
        /// line layout.
        /// </summary>
        public override string GetInvalidIntErrorMsg()
        {
            return IsErrorMsgWrapped ? ErrorStrings.ERROR_INVALID_CAPACITY_STRING_WRAPPED :
                                       ErrorStrings.ERROR_INVALID_CAPACITY_STRING;
        }
    }
}
