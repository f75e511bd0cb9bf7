/*
 * Checks that the composite collection lists the items of its sources one source after another,
 * never lists a source twice, and follows changes made directly on a source. A removed source
 * drops out completely. Every raised change action is recorded to check what reaches subscribers.
 */
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Linq;
using SelnoTix.UIUtilities;
using Xunit;

namespace SelnoTix.Tests.UIUtilities
{
    public class CompositeCollectionTests
    {
        // The composite lists its sources in the order they were added and passes their changes on; a removed
        // source is no longer listed nor heard.
        [Fact]
        public void SourcesAreListedInOrderAndTheirChangesPassedOn()
        {
            var departures = new ObservableCollection<string> { "EDDF" };
            var alternates = new ObservableCollection<string> { "EDDM", "EDDS" };
            var composite = new CompositeObservableCollection<string>();
            var actions = new System.Collections.Generic.List<NotifyCollectionChangedAction>();
            composite.CollectionChanged += (s, e) => actions.Add(e.Action);

            composite.AddSource(departures);
            composite.AddSource(alternates);
            // Adding the same source again does not list its items twice.
            composite.AddSource(departures);
            Assert.Equal(new[] { "EDDF", "EDDM", "EDDS" }, composite.ToArray());

            alternates.Remove("EDDM");
            departures.Add("EDDH");
            // EDDH comes after EDDF and before the second source's items, so each source's items
            // stay together.
            Assert.Equal(new[] { "EDDF", "EDDH", "EDDS" }, composite.ToArray());

            composite.RemoveSource(departures);
            departures.Clear();
            Assert.Equal(new[] { "EDDS" }, composite.ToArray());
            // The record ends with the Add from departures, so neither RemoveSource nor the later
            // Clear added an entry.
            Assert.Equal(new[] { NotifyCollectionChangedAction.Add, NotifyCollectionChangedAction.Add, NotifyCollectionChangedAction.Add,
                                 NotifyCollectionChangedAction.Remove, NotifyCollectionChangedAction.Add }, actions.ToArray());
        }
    }
}
