/*
 * Rule-engine property rule that matches when the specification value and the search value are
 * airports that compare equal.
 */
using SelnoTix.Utilities.ASRuleEngine;
using SelnoTix.NavigationDatabase.Interfaces;
using System.Linq.Expressions;
using System;

namespace SelnoTix.Domain.ASFlight.Entity.Rules
{
	public class AirportEqualsRule<SpecificationType, SearchType> : PropertyRule<SpecificationType, SearchType>
	{
		protected AirportEqualsRule() { }
        public AirportEqualsRule(
            Expression<Func<SpecificationType, object>> specProp,
            Expression<Func<SearchType, object>> searchProp,
            EmptyAction emptyAction = EmptyAction.FalseOnEitherEmpty,
            string description = ""
        ) : base(specProp, searchProp, emptyAction, description) { }

		/// <summary>
		/// A value that is null or not an IAirport makes the match false on either side; otherwise
		/// the result is the specification airport's Equals applied to the search airport.
		/// </summary>
		protected override CheckMatchResult OnCheckMatch(
			object specRes, object searchRes
		)
		{
			var s_SpecProp = specRes as IAirport;
			if (s_SpecProp == null) return new CheckMatchResult { Result = false };

			var s_SearchProp = searchRes as IAirport;
			if (s_SearchProp == null) return new CheckMatchResult { Result = false };

			return new CheckMatchResult
			{
				Result = s_SpecProp.Equals(s_SearchProp)
			};
		}
	}
}
