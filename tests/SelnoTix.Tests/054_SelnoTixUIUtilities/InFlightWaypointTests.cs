/*
 * Drives the reclearance waypoint view model with null passed to its constructor and checks input
 * validation in map-pick mode and waypoint mode.
 */
using SelnoTix.UIUtilities.ReclearanceInFlightUserDefinedRouteWaypoints;
using SelnoTix.Utility.ASGeometry.Coordinates;
using Xunit;

namespace SelnoTix.Tests.UIUtilities
{
    public class InFlightWaypointTests
    {
        // A typed decision point is a coordinate in decimal degrees; out of range or no number is refused.
        [Fact]
        public void ATypedCoordinateMustBeInRange()
        {
            var dialog = new ReclearanceInFlightUserDefinedRouteWaypointsViewModel(null)
            {
                SelectedWaypointSelection = WaypointSelection.PickedOnMap,
                Latitude = "59.5",
                Longitude = "-10.75"
            };
            // A negative longitude is accepted as long as it is a number in range.
            Assert.True(dialog.AreInputsValid());
            var coordinate = Assert.IsType<ASSphereCoord2D>(dialog.GetCoordinate());
            Assert.Equal(59.5, coordinate.LatitudeAsDouble, 6);
            Assert.Equal(-10.75, coordinate.LongitudeAsDouble, 6);

            // 95 is beyond the 90 degree latitude limit.
            dialog.Latitude = "95";
            Assert.False(dialog.AreInputsValid());
            // A letter prefix makes the text no number at all, so no coordinate is built.
            dialog.Latitude = "N59";
            Assert.Null(dialog.GetCoordinate());
        }

        // In waypoint mode a NAV point must be chosen.
        [Fact]
        public void WaypointModeNeedsAChosenPoint()
        {
            var dialog = new ReclearanceInFlightUserDefinedRouteWaypointsViewModel(null) { Latitude = "59.5", Longitude = "10.75" };
            // Waypoint mode is the default, and with no point chosen the inputs are invalid even
            // though both coordinates are in range.
            Assert.Equal(WaypointSelection.Waypoint, dialog.SelectedWaypointSelection);
            Assert.False(dialog.AreInputsValid());
            Assert.Empty(dialog.Waypoints);
        }
    }
}
