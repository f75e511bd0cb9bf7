/*
 * Exercises a reflection-driven search layer over ISearchable records. SearchPredicateBuilder
 * picks a builder for the named property's type (string, bool or DateTime) and returns a
 * predicate. SearchEngine applies predicates with FindAll, steps through matches with FindNext,
 * and rewrites text with Replace. RoutePoint is the sample record and Points is the fixed data.
 * FindAll results come back in array order, so matching Ids 3 and 2 are returned as [3, 2].
 * SearchFieldHelper lists the properties that carry Searchable and those that carry Editable.
 */
using System;
using System.Linq;
using SelnoTix.Utilities.GenericSearchEngine;
using SelnoTix.Utilities.GenericSearchEngine.Attributes;
using SelnoTix.Utilities.GenericSearchEngine.Interfaces;
using Xunit;

namespace SelnoTix.Tests.GenericSearchEngine
{
    public class RoutePoint : ISearchable
    {
        public int Id { get; set; }
        /// <summary>
        /// Name carries Searchable twice, and field discovery still lists it once. Editable makes
        /// Name the only property that Replace may change.
        /// </summary>
        [Searchable, Searchable, Editable] public string Name { get; set; }
        [Searchable] public bool IsAirport { get; set; }
        [Searchable] public DateTime Eta { get; set; }
        /// <summary>
        /// Level is marked Searchable, but its int type is refused by the builder with
        /// InvalidOperationException. Remark has no attribute, so asking for a predicate on it
        /// returns null.
        /// </summary>
        [Searchable] public int Level { get; set; }
        public string Remark { get; set; }
    }

    public class GenericSearchEngineTests
    {
        static readonly RoutePoint[] Points =
        {
            new RoutePoint { Id = 3, Name = "EDDF", IsAirport = true, Eta = new DateTime(2024, 3, 15, 8, 0, 0) },
            new RoutePoint { Id = 1, Name = "TOBAK", Eta = new DateTime(2024, 3, 15, 7, 0, 0) },
            new RoutePoint { Id = 2, Name = "tobix", Eta = new DateTime(2024, 3, 15, 7, 30, 0) },
        };

        [Fact]
        public void PredicateIsChosenByPropertyType()
        {
            var engine = new SearchEngine<RoutePoint>(Points);
            // Without the case flag, the Name search ignores case, so "TOB" StartsWith matches
            // both TOBAK and tobix. The Eta GreaterThan search against 07:00 keeps 08:00 (Id 3)
            // and 07:30 (Id 2) but not 07:00 itself (Id 1), so the comparison is strict.
            Assert.Equal(new[] { 1, 2 }, engine.FindAll(SearchPredicateBuilder<RoutePoint>.GetSearchPredicate("Name", "TOB", SearchComparer.StartsWith)).Select(p => p.Id));
            Assert.Equal(new[] { 3 }, engine.FindAll(SearchPredicateBuilder<RoutePoint>.GetSearchPredicate("IsAirport", "True", SearchComparer.Equals)).Select(p => p.Id));
            Assert.Equal(new[] { 3, 2 }, engine.FindAll(SearchPredicateBuilder<RoutePoint>.GetSearchPredicate("Eta", "2024-03-15T07:00:00", SearchComparer.GreaterThan)).Select(p => p.Id));
        }

        [Fact]
        public void CaseSensitivityAndNegatedTextComparers()
        {
            // ids calls the string builder directly with an explicit case-insensitive flag ci and
            // returns the matching Ids in array order.
            Func<string, SearchComparer, bool, int[]> ids = (v, c, ci) =>
                Points.Where(StringSearchPredicateBuilder<RoutePoint>.GetSearchPredicate("Name", v, c, ci)).Select(p => p.Id).ToArray();
            // With a case-sensitive StartsWith, "TOB" no longer matches "tobix".
            Assert.Equal(new[] { 1 }, ids("TOB", SearchComparer.StartsWith, false));
            // Ignoring case, EDDF and TOBAK don't contain "ix", while tobix does and is dropped.
            Assert.Equal(new[] { 3, 1 }, ids("ix", SearchComparer.DoesNotContain, true));
            Assert.Equal(new[] { 3, 2 }, ids("tobak", SearchComparer.NotEquals, true));
            Assert.Equal(new[] { 2 }, ids("IX", SearchComparer.EndsWith, true));
        }

        [Fact]
        public void UnmarkedOrUnsupportedPropertiesAndWrongComparersAreRefused()
        {
            // A property without Searchable gives null rather than an exception. An unsupported
            // property type (int Level) throws InvalidOperationException, and so does a comparer
            // that doesn't fit the type, such as GreaterThan on a string or Contains on a bool.
            Assert.Null(SearchPredicateBuilder<RoutePoint>.GetSearchPredicate("Remark", "x", SearchComparer.Equals));
            Assert.Throws<InvalidOperationException>(() => SearchPredicateBuilder<RoutePoint>.GetSearchPredicate("Level", "1", SearchComparer.Equals));
            Assert.Throws<InvalidOperationException>(() => SearchPredicateBuilder<RoutePoint>.GetSearchPredicate("Name", "x", SearchComparer.GreaterThan));
            Assert.Throws<InvalidOperationException>(() => BoolSearchPredicateBuilder<RoutePoint>.GetSearchPredicate("IsAirport", "x", SearchComparer.Contains));
        }

        [Fact]
        public void BadSearchValuesFailWhenTheFirstItemIsTested()
        {
            // Building a predicate from an unparsable value ("yes", "soon") succeeds; the
            // InvalidOperationException comes only when the predicate is first called on a record.
            var boolPredicate = BoolSearchPredicateBuilder<RoutePoint>.GetSearchPredicate("IsAirport", "yes", SearchComparer.Equals);
            Assert.Throws<InvalidOperationException>(() => boolPredicate(Points[0]));
            var datePredicate = DateSearchPredicateBuilder<RoutePoint>.GetSearchPredicate("Eta", "soon", SearchComparer.SmallerThan);
            Assert.Throws<InvalidOperationException>(() => datePredicate(Points[0]));
        }

        [Fact]
        public void FindNextStepsByIdAndWrapsAfterTheLastMatch()
        {
            var engine = new SearchEngine<RoutePoint>(Points);
            // Ignoring case, Contains "o" matches TOBAK (1) and tobix (2). After the last match,
            // FindNext returns null and puts CurrentId back to 0, so the next call starts over at
            // 1. Reset has the same effect in the middle of a search. An engine built over null
            // behaves as an empty list for FindAll.
            var predicate = SearchPredicateBuilder<RoutePoint>.GetSearchPredicate("Name", "o", SearchComparer.Contains);
            Assert.Equal(1, engine.FindNext(predicate).Id);
            Assert.Equal(2, engine.FindNext(predicate).Id);
            Assert.Null(engine.FindNext(predicate));
            Assert.Equal(0, engine.CurrentId);
            Assert.Equal(1, engine.FindNext(predicate).Id);
            engine.FindNext(predicate);
            engine.Reset();
            Assert.Equal(1, engine.FindNext(predicate).Id);
            Assert.Empty(new SearchEngine<RoutePoint>(null).FindAll(predicate));
        }

        // A record with Id 0 or an empty field: case-insensitive search passes over the empty field, and FindNext steps
        // on from the record with Id 0.
        [Fact]
        public void FindNextStepsOnFromIdZeroPastEmptyFields()
        {
            var engine = new SearchEngine<RoutePoint>(new[] { new RoutePoint { Id = 0, Name = "TOBAK" }, new RoutePoint { Id = 1 }, new RoutePoint { Id = 2, Name = "tobix" } });
            var predicate = SearchPredicateBuilder<RoutePoint>.GetSearchPredicate("Name", "tob", SearchComparer.Contains, true);
            Assert.Equal(0, engine.FindNext(predicate).Id);
            Assert.Equal(2, engine.FindNext(predicate).Id);
            // An Equals search that matches no record, the one with a null Name included, gives an
            // empty result rather than throwing.
            Assert.Empty(engine.FindAll(SearchPredicateBuilder<RoutePoint>.GetSearchPredicate("Name", "x", SearchComparer.Equals, true)));
        }

        [Fact]
        public void ReplaceChangesOnlyEditableProperties()
        {
            var point = new RoutePoint { Name = "TOBAK TOBAK", Remark = "TOBAK" };
            var engine = new SearchEngine<RoutePoint>(new[] { point });
            // Replace changes every occurrence in Name ("TOBAK TOBAK" becomes "TOBIX TOBIX"). On
            // Remark, which lacks Editable, the value is left as it is and nothing is thrown.
            engine.Replace(point, "Name", "BAK", "BIX");
            engine.Replace(point, "Remark", "BAK", "BIX");
            Assert.Equal("TOBIX TOBIX", point.Name);
            Assert.Equal("TOBAK", point.Remark);
        }

        [Fact]
        public void FieldDiscoveryListsMarkedPropertiesOnce()
        {
            // Names come in declaration order, with Name's doubled Searchable counted once.
            // GetSearchField returns null for an unmarked property.
            Assert.Equal(new[] { "Name", "IsAirport", "Eta", "Level" }, SearchFieldHelper.GetSearchFieldNames<RoutePoint>());
            Assert.Equal("Eta", SearchFieldHelper.GetSearchField<RoutePoint>("Eta").Name);
            Assert.Null(SearchFieldHelper.GetSearchField<RoutePoint>("Remark"));
            Assert.Equal(new[] { "Name" }, SearchFieldHelper.GetEditableProperties<RoutePoint>().Select(p => p.Name));
        }
    }
}
