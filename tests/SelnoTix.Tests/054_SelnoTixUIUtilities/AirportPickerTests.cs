using System;
using System.Collections.Generic;
using SelnoTix.UIUtilities.ASAirportSelector;
using Xunit;

namespace SelnoTix.Tests.UIUtilities
{
    public class AirportPickerTests
    {
        // An airport's NOTAM is fetched once through its delegate, on opening, and announced as "Notam".
        [Fact]
        public void TheNotamIsFetchedWhenAsked()
        {
            int calls = 0;
            var item = new NewAirportDisplayItem();
            item.setNotamDelegate(() => { calls++; return "A0001/24 RWY 07L CLSD"; });
            var raised = new List<string>();
            item.PropertyChanged += (s, e) => raised.Add(e.PropertyName);

            Assert.False(item.IsNotamInitialised);
            Assert.Equal(0, calls);
            item.updateNotamDataAsync().Wait();

            Assert.True(item.IsNotamInitialised);
            Assert.Equal("A0001/24 RWY 07L CLSD", item.Notam);
            Assert.Equal(1, calls);
            Assert.Contains("Notam", raised);
        }

        // A failed fetch still ends the update (the picker waits for "Notam"), with no NOTAM.
        [Fact]
        public void AFailedNotamFetchStillEndsTheUpdate()
        {
            var item = new NewAirportDisplayItem();
            item.setNotamDelegate(() => throw new InvalidOperationException("no NOTAM service"));
            var raised = new List<string>();
            item.PropertyChanged += (s, e) => raised.Add(e.PropertyName);

            item.updateNotamDataAsync().Wait();

            Assert.True(item.IsNotamInitialised);
            Assert.Null(item.Notam);
            Assert.Contains("Notam", raised);
        }
    }
}
