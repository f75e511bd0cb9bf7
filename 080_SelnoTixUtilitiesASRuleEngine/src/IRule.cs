/*
 * One check of a search object against a specification object.
 */
namespace SelnoTix.Utilities.ASRuleEngine
{
    public interface IRule<SpecificationType, SearchType>
    {
        CheckMatchResult CheckMatch(SpecificationType specObj, SearchType searchObj);
    }
}
