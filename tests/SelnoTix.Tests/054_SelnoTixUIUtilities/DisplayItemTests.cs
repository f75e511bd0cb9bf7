/*
 * Covers two view items of the runway and route pickers. The runway item loads its procedures and
 * no-use list through delegates in the background and announces ProcedureList when done, which the
 * test waits for with an event. The route point item formats a sphere coordinate in degrees,
 * minutes and seconds.
 */
using System.Collections.Generic;
using System.Threading;
using SelnoTix.Domain.ASRoute.RouteEntities;
using SelnoTix.NavigationDatabase.Route;
using SelnoTix.UIUtilities.Route;
using SelnoTix.UIUtilities.RunwaySelector;
using SelnoTix.Utility.ASGeometry.Coordinates;
using SelnoTix.Utility.ASGeometry.Primitives;
using Xunit;

namespace SelnoTix.Tests.UIUtilities
{
    public class DisplayItemTests
    {
        // A runway's procedures and its no-use list are read through their delegates in the background, then announced.
        [Fact]
        public void RunwayProceduresAreLoadedInTheBackground()
        {
            var runway = new RunwayDisplayItem();
            var noUse = new Dictionary<string, List<string>> { { "25C", new List<string> { "ANEKI1L" } } };
            runway.SetProcedureListDelegate(() => new List<SidStarWrapper>());
            runway.SetGetNoUseProceduresDelegate(() => noUse);
            var loaded = new ManualResetEventSlim();
            runway.PropertyChanged += (s, e) => { if (e.PropertyName == "ProcedureList") loaded.Set(); };

            runway.UpdateProcedureDataAsync();

            // Wait returns false after 30 seconds, so a load that never finishes fails the test
            // instead of hanging it.
            Assert.True(loaded.Wait(30000));
            Assert.Empty(runway.ProcedureList);
            // The dictionary from the delegate is kept as the same instance.
            Assert.Same(noUse, runway.NoUseProcedureList);
        }

        // A route point is listed with its identifier and its position in degrees, minutes and seconds.
        [Fact]
        public void RoutePointsShowTheirPosition()
        {
            var point = new ERoutePoint { PointId = "FFM", Name = "Frankfurt", Position = new ASPoint(new ASSphereCoord2D(52.5083333333, 13.2625)) };
            var item = new RoutePointViewItem(point);

            Assert.Equal("FFM", item.Waypoint);
            // 52.5083333333° is 52° 30.5', which is 52° 30' 30" N, and 13.2625° is 13° 15.75',
            // which is 13° 15' 45" E; longitude gets three degree digits.
            Assert.Equal("523030N 0131545E", item.CoordinateString);
            Assert.Equal(string.Empty, new DummyRoutePointViewItem("DCT").CoordinateString);
        }
    }
}
