/*
 * Checks each concrete quantity, from length, mass and pressure to temperature and time, together
 * with the flight-level types built on length. Values are created in one unit and read in another,
 * so each assertion traces a conversion factor. The flight-level tests show how forms such as FL,
 * F, M, GND, UNLTD and bare integers map onto a level. An ambiguous integer is decided by an
 * optional behaviour argument. ISA points pair a level with a deviation and are compared by value.
 */
using System;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Pressure;
using SelnoTix.Utility.ASUnits.Temperature;
using SelnoTix.Utility.ASUnits.Time;
using Xunit;

namespace SelnoTix.Tests.Units
{
    public class QuantityTests
    {
        [Fact]
        public void LengthsConvertAndAddInMetres()
        {
            var distance = ASLength.Create<NauticalMile>(250);
            Assert.Equal(463000, distance.In<Meter>(), 6);
            // 463000 m / 0.3048 m per foot ≈ 1519028.87 ft.
            Assert.Equal(1519028.87, distance.In<Feet>(2), 2);

            var sum = ASLength.Create(new Kilometer(), 1) + ASLength.Create<Meter>(500);
            Assert.Equal(1500, sum.In<Meter>(), 9);
            // One foot is 0.3048 m, so it compares smaller across units.
            Assert.True(ASLength.Create<Feet>(1) < ASLength.Create<Meter>(1));
            // Adding null returns the left operand itself, not a new measurement.
            Assert.Same(sum, sum + null);
            // Dividing by zero throws instead of producing an infinite length.
            Assert.Throws<DivideByZeroException>(() => sum / 0);
        }

        [Fact]
        public void MassesConvertAndCompareInPounds()
        {
            var fuel = ASMass.Create<Tonne>(1.5) + ASMass.Create<Kilogram>(500);
            Assert.Equal(2000, fuel.In<Kilogram>(), 9);
            // 2000 kg / 0.45359237 kg per pound ≈ 4409.245 lb.
            Assert.Equal(4409.245, fuel.InPounds(), 3);
            Assert.True(ASMass.Create<Tonne>(1) == ASMass.Create<Kilogram>(1000));
            Assert.True(ASMass.Create<Pound>(1) < ASMass.Create<Kilogram>(1));
            // Subtracting null yields a zero mass, unlike adding null, which returns the left
            // operand.
            Assert.True((ASMass.Create<Kilogram>(5) - null).IsZero());
        }

        [Fact]
        public void FlightLevelsParseAndGiveAltitudes()
        {
            Assert.Equal(350, ASFeetFlightLevel.Parse("FL350").Level);
            // F350 is read like FL350: level 350 × 100 ft = 35000 ft, which is 35000 × 0.3048 =
            // 10668 m.
            Assert.Equal(35000, ASFeetFlightLevel.Parse("F350").CalculateStandardAltitude().In<Feet>(), 6);
            Assert.Equal(10668, ASFeetFlightLevel.Parse("FL350").CalculateStandardAltitude().In<Meter>(), 6);
            // A metric M form becomes a feet level: M1010 gives 331, while M1000 is refused
            // further down.
            Assert.Equal(331, ASFeetFlightLevel.Parse("M1010").Level);
            // GND and UNLTD map to the fixed levels 0 and 999.
            Assert.Equal(0, ASFeetFlightLevel.Parse("GND").Level);
            Assert.Equal(999, ASFeetFlightLevel.Parse("UNLTD").Level);
            // 35040 ft gives FL350, with the 40 ft remainder dropped.
            Assert.Equal("FL350", new ASFeetFlightLevel(ASLength.Create<Feet>(35040)).ToString());
            Assert.Equal(101325, ASPressure.StandardPressure.In<Pascal>(), 6);
            // The argument 2 rounds the result to two decimals, which is what lets the exact
            // comparison with 29.92 pass.
            Assert.Equal(29.92, ASPressure.StandardPressure.In<InchMercury>(2));
            // The metric level prints with an S prefix.
            Assert.Equal("S1010", new ASMetricFlightLevel(1010).ToString());
        }

        [Fact]
        public void BareNumbersFollowTheAmbiguityRule()
        {
            ASFeetFlightLevel level;
            // 35000 is read as feet and divided by 100, and 350 is read as a level; 300 and 355
            // are refused unless a behaviour decides.
            Assert.True(ASFeetFlightLevel.TryParse("35000", out level));
            Assert.Equal(350, level.Level);
            Assert.True(ASFeetFlightLevel.TryParse("350", out level));
            Assert.Equal(350, level.Level);
            Assert.False(ASFeetFlightLevel.TryParse("300", out level));
            Assert.False(ASFeetFlightLevel.TryParse("355", out level));
            // AsFlightLevel takes 300 as FL300, while AsFeet takes it as 300 ft, which is level 3.
            Assert.True(ASFeetFlightLevel.TryParse("300", out level, AmbiguousIntegerBehaviour.AsFlightLevel));
            Assert.Equal(300, level.Level);
            Assert.True(ASFeetFlightLevel.TryParse("300", out level, AmbiguousIntegerBehaviour.AsFeet));
            Assert.Equal(3, level.Level);
            Assert.False(ASFeetFlightLevel.TryParse("FL35A", out level));
            // Empty text and an unlisted metric level both make Parse throw a plain Exception.
            Assert.Throws<Exception>(() => ASFeetFlightLevel.Parse(""));
            Assert.Throws<Exception>(() => ASFeetFlightLevel.Parse("M1000"));
        }

        [Fact]
        public void NegativeFlightLevelIsRejectedWithTheResourceText()
        {
            var level = new ASFeetFlightLevel(100);
            // The Level setter rejects negatives with an ArgumentException whose message starts
            // with the resource text.
            var error = Assert.Throws<ArgumentException>(() => level.Level = -1);
            Assert.StartsWith("Illegal flight level", error.Message);
        }

        [Fact]
        public void IsaPointsCompareByLevelAndDeviation()
        {
            var point = new ASISAPoint(ASFeetFlightLevel.Parse("FL350"), 10);
            Assert.Equal("FL350, ISA: 10", point.ToString());
            Assert.Equal(point, new ASISAPoint(new ASFeetFlightLevel(350), 10));
            Assert.Equal(point.GetHashCode(), new ASISAPoint(new ASFeetFlightLevel(350), 10).GetHashCode());
            Assert.NotEqual(point, new ASISAPoint(new ASFeetFlightLevel(350), 5));
            // Without a level the deviation is not compared: deviations 1 and 7 still give equal
            // points, yet a point with a level never equals one without.
            Assert.Equal(new ASISAPoint(null, 1), new ASISAPoint(null, 7));
            Assert.NotEqual(point, new ASISAPoint(null, 10));
        }

        [Fact]
        public void TemperaturesAndTimesCombineInTheirBaseUnits()
        {
            var temperature = ASTemperature.Create<Kelvin>(288.15) + ASTemperature.Create(new Kelvin(), 10);
            // 288.15 K + 10 K = 298.15 K.
            Assert.Equal(298.15, temperature.In<Kelvin>(), 9);

            var time = ASTime.Create<Hour>(1.5) + ASTime.Create<Minute>(30);
            // 1.5 h is 90 min; adding 30 gives 120 min, or 7200 s.
            Assert.Equal(120, time.InMinutes(), 9);
            Assert.Equal(7200, (time + null).In<Second>(), 9);
            // TimeSpan gives the same duration, 1900 ms.
            Assert.Equal(TimeSpan.FromMilliseconds(1900), ASTime.Create<Millisecond>(1900).TimeSpan);
            Assert.Equal(2.5, ASTime.Create<Millisecond>(2500).In(new Second()), 9);
        }
    }
}
