/*
 * Base for rules that read one value from the specification object and one from the search object.
 * CheckMatch first runs checkEmptyState, which uses the EmptyAction setting to decide the result
 * when either value is null or counts as empty. Only when that step returns Continue are the
 * values passed to the subclass's OnCheckMatch. Getters can be given as expressions, which are
 * compiled, or as plain delegates. Subclasses can add empty handling by overriding
 * AdditionalEmptyChecks, which runs only when no EmptyAction case decided the result.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq.Expressions;

namespace SelnoTix.Utilities.ASRuleEngine
{
    public abstract class PropertyRule<SpecificationType, SearchType> : IRule<SpecificationType, SearchType>
    {
        protected Func<SpecificationType, object> specProperty;
        protected Func<SearchType, object> searchProperty;
        protected EmptyAction emptyAction;
        /// <summary>
        /// Maps a type to a test for whether a non-null value of that type counts as empty. It is
        /// filled by the parameterless constructor, which both other constructors chain to.
        /// </summary>
        Dictionary<Type, Func<Object, bool> > specialEmptyChecks;
        protected string m_Description;

        protected PropertyRule() { initializeSpecialEmptyChecks(); }
        protected PropertyRule(Expression<Func<SpecificationType, object>> specProp,
            Expression<Func<SearchType, object>> searchProp, EmptyAction emptyAction, string description) : this()
        {
            // The expressions are compiled once here and the delegates are reused for every check.
            this.specProperty = specProp.Compile();
            this.searchProperty = searchProp.Compile();
            this.emptyAction = emptyAction;
            m_Description = description;
        }

        protected PropertyRule(Func<SpecificationType, object> specProp, Func<SearchType, object> searchProp,
            EmptyAction emptyAction, string description) : this()
        {
            this.specProperty = specProp;
            this.searchProperty = searchProp;
            this.emptyAction = emptyAction;
            this.m_Description = description;
        }
        protected object GetSearchValue(SearchType obj)
        {
            try
            {
                // A getter such as x => x.Customer.Name with a null Customer throws
                // NullReferenceException. That exception becomes null, so the value counts as
                // empty, while other exceptions still propagate.
                return this.searchProperty.Invoke(obj);
            }
            catch (NullReferenceException)
            {
                return null; // If any of the objects in LINQ expression string is null return null
            }
        }

        protected object GetSpecValue(SpecificationType obj)
        {
            try
            {
                return this.specProperty.Invoke(obj);
            }
            catch (NullReferenceException)
            {
                return null; // If any of the objects in LINQ expression string is null return null
            }
        }

        protected virtual EmptyCheckResult checkEmptyState(SpecificationType specObj, SearchType searchObj)
        {
            object searchVal = GetSearchValue(searchObj);
            object specVal = GetSpecValue(specObj);

            bool isSearchValueEmpty = false;
            bool isSpecValueEmpty = false;

            // A non-null value also counts as empty when a special check says so, e.g. "  " or a
            // list with no items.
            if (searchVal == null || performSpecailEmptyChecks(searchVal))
            {
                isSearchValueEmpty = true;
            }
            if (specVal == null || performSpecailEmptyChecks(specVal))
            {
                isSpecValueEmpty = true;
            }

            // The both-empty settings are checked first; e.g. TrueOnBothEmpty with spec "" and
            // search null gives ReturnTrue.
            if (isSpecValueEmpty & isSearchValueEmpty && this.emptyAction == EmptyAction.TrueOnBothEmpty)
                return EmptyCheckResult.ReturnTrue;

            if (isSpecValueEmpty & isSearchValueEmpty && this.emptyAction == EmptyAction.FalseOnBothEmpty)
                return EmptyCheckResult.ReturnFalse;

            // Example: with FalseOnEitherEmpty, spec "" and search "x" return ReturnFalse here,
            // before any true setting is looked at.
            if (isSpecValueEmpty)
            {
                if (this.emptyAction == EmptyAction.FalseOnSpecificationEmpty || this.emptyAction == EmptyAction.FalseOnEitherEmpty)
                    return EmptyCheckResult.ReturnFalse;
            }

            if (isSearchValueEmpty)
            {
                if (this.emptyAction == EmptyAction.FalseOnSearchEmpty || this.emptyAction == EmptyAction.FalseOnEitherEmpty)
                    return EmptyCheckResult.ReturnFalse;
            }

            // TrueOnEitherEmpty passes whenever either side is empty, and TrueOnSpecificationEmpty
            // passes on an empty spec even if search is empty too.
            if (isSpecValueEmpty)
            {
                if (this.emptyAction == EmptyAction.TrueOnEitherEmpty || this.emptyAction == EmptyAction.TrueOnSpecificationEmpty)
                    return EmptyCheckResult.ReturnTrue;
            }

            if (isSearchValueEmpty)
            {
                if (this.emptyAction == EmptyAction.TrueOnEitherEmpty || this.emptyAction == EmptyAction.TrueOnSearchEmpty)
                    return EmptyCheckResult.ReturnTrue;
            }

            // With TrueOnSpecificationEmpty, an empty search value beside a filled spec fails; the
            // next block mirrors this for TrueOnSearchEmpty.
            if (isSearchValueEmpty)
            {
                if (this.emptyAction == EmptyAction.TrueOnSpecificationEmpty)
                    return EmptyCheckResult.ReturnFalse;
            }

            if (isSpecValueEmpty)
            {
                if (this.emptyAction == EmptyAction.TrueOnSearchEmpty)
                    return EmptyCheckResult.ReturnFalse;
            }

            // Uncovered cases fall through to here, e.g. TrueOnBothEmpty with only one side empty.
            // OnCheckMatch may then receive a null or empty value.
            return this.AdditionalEmptyChecks(specVal, searchVal);
        }

        protected virtual EmptyCheckResult AdditionalEmptyChecks(object specValue, object searchValue) { return EmptyCheckResult.Continue; }
        protected enum EmptyCheckResult { ReturnFalse, ReturnTrue, Continue };

        /// <summary>
        /// Runs the empty handling, and only on Continue reads both values again and hands them to
        /// OnCheckMatch, so the getters run twice on that path.
        /// </summary>
        public CheckMatchResult CheckMatch(SpecificationType specObj, SearchType searchObj)
        {
            EmptyCheckResult canContinue = this.checkEmptyState(specObj, searchObj);

            // Results decided here carry IsEmptyCheckResult, so rule chains add no match weight
            // for them.
            if (canContinue == EmptyCheckResult.ReturnFalse)
                return new CheckMatchResult { IsEmptyCheckResult = true, Result = false };
            

            if (canContinue == EmptyCheckResult.ReturnTrue)
                return new CheckMatchResult { IsEmptyCheckResult = true, Result = true };

            object specRes = GetSpecValue(specObj);
            object searchRes = GetSearchValue(searchObj);
            return OnCheckMatch(specRes, searchRes);
        }
        protected abstract CheckMatchResult OnCheckMatch(object specValue, object searchValue);

        private bool performSpecailEmptyChecks(object obj)
        {
            // The first key the value's type is assignable to decides. A string, which is also
            // IEnumerable, is judged by whichever key the loop reaches first.
            foreach (var type in specialEmptyChecks.Keys)
            {
                if (type.IsAssignableFrom(obj.GetType()))
                {
                    return specialEmptyChecks[type](obj);
                }
            }
            return false;
        }

        private void initializeSpecialEmptyChecks()
        {
            specialEmptyChecks = new Dictionary<Type, Func<object, bool>>();

            // Checking if string is empty is different than a regular empty check. Both '' and ' ' are  considered to be empty
            specialEmptyChecks.Add(typeof(string), (obj) =>  string.IsNullOrWhiteSpace((string)obj));
            // A sequence counts as empty when its first MoveNext fails. Only one element is
            // pulled, so a lazy sequence runs its first step here, and the enumerator is disposed
            // even if MoveNext throws.
            specialEmptyChecks.Add(typeof(IEnumerable), (obj) =>
            {
                IEnumerator enumerator = ((IEnumerable)obj).GetEnumerator();
                try { return !enumerator.MoveNext(); }
                finally { IDisposable disposable = enumerator as IDisposable; if (disposable != null) disposable.Dispose(); }
            });
        }
    }
}
