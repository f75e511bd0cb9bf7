/*
 * Tests the rule engine with Spec as the specification and Candidate as the searched item, which
 * carries a MatchWeight that passing rules raise. A rule is checked through
 * CheckMatch(specification, candidate), whose CheckMatchResult gives the verdict in Result.
 * ASMatcher filters a candidate list with one rule, while And and Or chains combine rules in
 * order. EmptyAction settles a check when values are blank, null or empty lists, and the string
 * and sequence rules add wildcards, case handling and collection tests.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.Utilities.ASRuleEngine;
using Xunit;

namespace SelnoTix.Tests.ASRuleEngine
{
    public class RuleEngineTests
    {
        public class Spec
        {
            public string Icao { get; set; }
            public int Mass { get; set; }
            public List<string> Codes { get; set; }
            public Spec Inner { get; set; }
        }

        /// <summary>
        /// Implements IMatchWeightEnabledEntity so that passing rules can raise MatchWeight; each
        /// new Candidate starts at 0.
        /// </summary>
        public class Candidate : IMatchWeightEnabledEntity
        {
            public string Icao { get; set; }
            public int MaxMass { get; set; }
            public List<string> Codes { get; set; }
            public int MatchWeight { get; set; }
        }

        /// <summary>
        /// Shared by many tests. Its Inner is null, which the empty-value and null-path checks rely
        /// on.
        /// </summary>
        static readonly Spec Eddf = new Spec { Icao = "EDDF", Mass = 50, Codes = new List<string> { "A", "B", "C" } };

        /// <summary>
        /// Keeps only Result and discards whether the verdict came from the empty-value rule.
        /// </summary>
        static bool Check(IRule<Spec, Candidate> rule, Spec s, Candidate c) => rule.CheckMatch(s, c).Result;

        [Fact]
        public void MatcherReturnsCandidatesWhoseRulePasses()
        {
            // Two equal EDDF candidates are both returned, so matching does not remove duplicates.
            var candidates = new[] { new Candidate { Icao = "EDDF" }, new Candidate { Icao = "LOWW" }, new Candidate { Icao = "EDDF" } };
            var matcher = new ASMatcher<Spec, Candidate>(candidates) { Rule = new PropertyEqualsRule<Spec, Candidate>(s => s.Icao, c => c.Icao) };

            var matches = matcher.GetMatches(Eddf).ToList();

            Assert.Equal(2, matches.Count);
            Assert.All(matches, m => Assert.Equal("EDDF", m.Icao));
            // No match gives an empty sequence, not null.
            Assert.Empty(matcher.GetMatches(new Spec { Icao = "KJFK" }));
        }

        [Fact]
        public void AndChainWeighsEachRealPassAndStopsAtFirstFailure()
        {
            var and = new AndRuleChain<Spec, Candidate>();
            and.AddRule(new PropertyEqualsRule<Spec, Candidate>(s => s.Icao, c => c.Icao));
            // Both Eddf.Inner and the candidate's Codes are null, so this rule passes through
            // TrueOnBothEmpty without comparing.
            and.AddRule(new PropertyEqualsRule<Spec, Candidate>(s => s.Inner, c => c.Codes, EmptyAction.TrueOnBothEmpty));
            // Requires the specification's Mass to be at most the candidate's MaxMass.
            and.AddRule(new PropertyCompareRule<Spec, Candidate>(s => s.Mass, c => c.MaxMass, CompareRequirement.SmallerThanOrEqual));

            // Trace: the Icao pass adds 1, the empty pass adds 0 and 50 <= 60 adds 1, giving a
            // weight of 2.
            var fits = new Candidate { Icao = "EDDF", MaxMass = 60 };
            Assert.True(Check(and, Eddf, fits));
            Assert.Equal(2, fits.MatchWeight); // the empty-value pass adds no weight

            // 50 <= 40 fails at the third rule, after the first rule has already added 1.
            var tooLight = new Candidate { Icao = "EDDF", MaxMass = 40 };
            Assert.False(Check(and, Eddf, tooLight));
            Assert.Equal(1, tooLight.MatchWeight); // weight of the earlier pass stays

            // With no rules left the And chain passes, even for a candidate that failed before.
            and.ClearRules();
            Assert.True(Check(and, Eddf, tooLight));
        }

        [Fact]
        public void OrChainPassesOnFirstSuccessAndFailsWhenEmpty()
        {
            var or = new OrRuleChain<Spec, Candidate>();
            // An Or chain without rules fails.
            Assert.False(Check(or, Eddf, new Candidate()));

            or.AddRule(new PropertyEqualsRule<Spec, Candidate>(s => s.Icao, c => c.Icao));
            // SmallerTham holds when the specification value is below the candidate's, so 50 < 60
            // would pass and add weight.
            or.AddRule(new PropertyCompareRule<Spec, Candidate>(s => s.Mass, c => c.MaxMass, CompareRequirement.SmallerTham));
            var candidate = new Candidate { Icao = "EDDF", MaxMass = 60 };
            Assert.True(Check(or, Eddf, candidate));
            // The weight is 1, not 2: the Icao rule passed first and the second rule added
            // nothing.
            Assert.Equal(1, candidate.MatchWeight);
            // Both rules fail here: LOWW differs, and 50 < 10 is false.
            Assert.False(Check(or, Eddf, new Candidate { Icao = "LOWW", MaxMass = 10 }));
        }

        [Fact]
        public void CompareRuleOrdersSpecificationAgainstSearch()
        {
            PropertyCompareRule<Spec, Candidate> Rule(CompareRequirement r) => new PropertyCompareRule<Spec, Candidate>(s => s.Mass, c => c.MaxMass, r);
            var equal = new Candidate { MaxMass = 50 };
            var smaller = new Candidate { MaxMass = 40 };

            // The specification value stands on the left: 50 > 40 passes, 50 > 50 does not, 50 >=
            // 50 does, and 50 < 40 does not.
            Assert.True(Check(Rule(CompareRequirement.BiggerThan), Eddf, smaller));
            Assert.False(Check(Rule(CompareRequirement.BiggerThan), Eddf, equal));
            Assert.True(Check(Rule(CompareRequirement.BiggerThanOrEqual), Eddf, equal));
            Assert.False(Check(Rule(CompareRequirement.SmallerTham), Eddf, smaller));

            var notComparable = new PropertyCompareRule<Spec, Candidate>(s => s.Codes, c => c.Codes, CompareRequirement.BiggerThan);
            // Lists have no ordering, so the compare rule throws; Assert.Throws demands exactly
            // System.Exception.
            Assert.Throws<Exception>(() => notComparable.CheckMatch(Eddf, new Candidate { Codes = new List<string> { "X" } }));
        }

        [Fact]
        public void StringRulesHonourWildcardsAndCase()
        {
            // The pattern is set on the candidate side and the plain value on the specification
            // side, so wildcards are read from the search value.
            bool Eq(string pattern, string value, bool ignoreCase = false) =>
                new StringPropertyEqualsRule<Spec, Candidate>(s => s.Icao, c => c.Icao, ignoreCase: ignoreCase).CheckMatch(new Spec { Icao = value }, new Candidate { Icao = pattern }).Result;
            bool NotEq(string pattern, string value) =>
                new StringPropertyNotEqualsRule<Spec, Candidate>(s => s.Icao, c => c.Icao).CheckMatch(new Spec { Icao = value }, new Candidate { Icao = pattern }).Result;

            Assert.True(Eq("$ED", "EDDF"));
            Assert.True(Eq("ED#", "EDDF"));
            // 'EDD*' matches the four-letter EDDF but 'ED*' does not, so '*' cannot stand for any
            // run of characters.
            Assert.True(Eq("EDD*", "EDDF"));
            Assert.False(Eq("ED*", "EDDF"));
            // Case counts by default.
            Assert.False(Eq("eddf", "EDDF"));
            Assert.True(Eq("eddf", "EDDF", ignoreCase: true));
            // With wildcards off, '#' is a plain character, so ED# does not equal EDDF.
            Assert.False(new StringPropertyEqualsRule<Spec, Candidate>(s => s.Icao, c => c.Icao, enableWildCards: false)
                .CheckMatch(new Spec { Icao = "EDDF" }, new Candidate { Icao = "ED#" }).Result);

            // The not-equals rule is the inverse of the wildcard match: ED* fails to match, so it
            // passes, and $ED matches, so it fails.
            Assert.True(NotEq("ED*", "EDDF"));
            Assert.False(NotEq("$ED", "EDDF"));
            Assert.True(NotEq("LOWW", "EDDF"));
        }

        [Fact]
        public void SequenceRulesCompareCollections()
        {
            var spec = new Spec { Icao = "B", Codes = new List<string> { "A", "B", "C" } };
            // The search list holds a null entry next to B.
            var search = new Candidate { Icao = "C", Codes = new List<string> { null, "B" } };

            // The candidate's Codes contain the specification's Icao, B.
            Assert.True(new SearchSequenceContainsRule<Spec, Candidate>(s => s.Icao, c => c.Codes).CheckMatch(spec, search).Result);
            // The specification's Codes contain the candidate's Icao, C.
            Assert.True(new SpecificationSequenceContainsRule<Spec, Candidate>(s => s.Codes, c => c.Icao).CheckMatch(spec, search).Result);
            // Both lists share B.
            Assert.True(new SequenceContainsCommonObjectRule<Spec, Candidate>(s => s.Codes, c => c.Codes).CheckMatch(spec, search).Result);
            // Order does not count, and the search need not hold every specification item: {C, A}
            // passes against {A, B, C} below, while {null, B} fails here.
            Assert.False(new SequenceMatchRule<Spec, Candidate>(s => s.Codes, c => c.Codes).CheckMatch(spec, search).Result);
            Assert.True(new SequenceMatchRule<Spec, Candidate>(s => s.Codes, c => c.Codes)
                .CheckMatch(spec, new Candidate { Codes = new List<string> { "C", "A" } }).Result);
            // Only the specification side is empty, so TrueOnBothEmpty does not apply; the lists
            // are compared and share nothing.
            Assert.False(new SequenceContainsCommonObjectRule<Spec, Candidate>(s => s.Codes, c => c.Codes, EmptyAction.TrueOnBothEmpty).CheckMatch(new Spec(), search).Result);
        }

        [Fact]
        public void EmptyActionDecidesWithoutComparing()
        {
            // blank text, null and empty lists count as empty
            CheckMatchResult Run(EmptyAction a, string specIcao, List<string> codes) =>
                new PropertyEqualsRule<Spec, Candidate>(s => s.Icao, c => c.Codes, a)
                    .CheckMatch(new Spec { Icao = specIcao }, new Candidate { Codes = codes });
            var none = new List<string>();
            var some = new List<string> { "X" };

            // Blank text and an empty list both count as empty, so FalseOnBothEmpty gives false.
            Assert.False(Run(EmptyAction.FalseOnBothEmpty, " ", none).Result);
            Assert.True(Run(EmptyAction.TrueOnBothEmpty, null, none).Result);
            // IsEmptyCheckResult marks a verdict that the empty-value rule made.
            Assert.True(Run(EmptyAction.TrueOnBothEmpty, null, none).IsEmptyCheckResult);
            Assert.False(Run(EmptyAction.TrueOnBothEmpty, null, some).Result); // one side empty: compared, not thrown
            Assert.False(Run(EmptyAction.FalseOnSpecificationEmpty, "", some).Result);
            Assert.True(Run(EmptyAction.TrueOnSpecificationEmpty, "", some).Result);
            // TrueOnSearchEmpty does not fire when only the specification is empty, and an empty
            // string compared with a list then fails.
            Assert.False(Run(EmptyAction.TrueOnSearchEmpty, "", some).Result);
            // One empty side is enough for TrueOnEitherEmpty.
            Assert.True(Run(EmptyAction.TrueOnEitherEmpty, "EDDF", none).Result);

            // a null link in the selector path counts as empty instead of throwing
            var nullPath = new PropertyEqualsRule<Spec, Candidate>(s => s.Inner.Icao, c => c.Icao, EmptyAction.FalseOnSpecificationEmpty);
            // Eddf.Inner is null, so s.Inner.Icao counts as an empty specification and
            // FalseOnSpecificationEmpty decides.
            Assert.False(nullPath.CheckMatch(Eddf, new Candidate { Icao = "EDDF" }).Result);

            // Compares the candidate's Icao with a fixed value, so no specification is needed, as
            // the null passed below shows.
            var simple = new SimplePropertySelectionRule<Spec, Candidate>(c => c.Icao, "EDDF", EmptyAction.TrueOnSpecificationEmpty);
            // A null candidate value fails despite TrueOnSpecificationEmpty.
            Assert.False(simple.CheckMatch(null, new Candidate()).Result);
            Assert.True(simple.CheckMatch(null, new Candidate { Icao = "EDDF" }).Result);
        }
    }
}
