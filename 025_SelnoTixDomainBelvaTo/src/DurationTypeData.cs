/*
 * Duration kept as text, with corrected values as a string array and a source.
 */
namespace SelnoTix.Domain.BelvaTo
{
    public struct DurationTypeData
    {
        public string Value;
        public string[] CorrectedValue;
        public string CorrectedSource;
    }
}
