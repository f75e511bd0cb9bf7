using SelnoTix.Geography.Calculations;
using SelnoTix.Utility.OceanicTrackParser.ExtensionMethods;
using Xunit;

namespace SelnoTix.Tests.OceanicTrackParse
{
    public class PositionExtensionMethodsTests
    {
        private static Position At(double lat, double lon) => new Position { Latitude = lat, Longitude = lon };

        [Fact]
        public void CalcDistanceTo_GivesNauticalMilesAndNegativeInfinityForAMissingPoint()
        {
            // Gander to Shannon, 3179 km or 1716 NM on the mean-radius sphere.
            Assert.Equal(1716, At(48.9369, -54.5681).CalcDistanceTo(At(52.7020, -8.9248)), 0);
            Assert.Equal(double.NegativeInfinity, At(52, -30).CalcDistanceTo(null));
        }

        [Theory]
        [InlineData(52.75, -30.0, "5245N03000W")]
        [InlineData(52.0, -30.0, "52N030W")]
        [InlineData(-5.5, 170.25, "0530S17015E")]
        // Minutes are cut, not rounded: 52.999 is 52 degrees 59 minutes.
        [InlineData(52.999, 20.0, "5259N02000E")]
        // 50.3 - 50 is a little below 0.3 in binary floating point; it is still 18 minutes.
        [InlineData(50.3, -20.0, "5018N02000W")]
        public void ToIcaoString_WritesMinutesOnlyWhenACoordinateHasThem(double lat, double lon, string expected)
        {
            Assert.Equal(expected, At(lat, lon).ToIcaoString());
        }
    }
}
