/*
 * Exercises the measurement types end to end. Text is parsed against the unit labels that each
 * quantity registers, and the result is converted between units, compared within a tolerance and
 * divided into composite units. Labels are only found once the quantity's static constructor has
 * run, which is why the parsing test touches ASLength and ASTime first. Failures show up as false
 * from TryParse, as FormatException from Parse, or as a plain Exception carrying a resource text.
 */
using System;
using System.Globalization;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Composite;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Speed;
using SelnoTix.Utility.ASUnits.Time;
using Xunit;

namespace SelnoTix.Tests.Units
{
    public class MeasurementTests
    {
        // Text -> registered unit -> measurement -> converted value.
        [Fact]
        public void ParsesTextThroughTheUnitRegistryAndConverts()
        {
            var touch = ASLength.Zero; // the unit labels are registered by ASLength's static constructor

            // Surrounding spaces are accepted; 250 NM at 1852 m each gives 463000 m.
            var length = ASLength.Parse(" 250 NM ", culture: CultureInfo.InvariantCulture);
            Assert.IsType<ASLength>(length);
            Assert.Equal(463000, length.In<Meter>(), 6);

            var time = ASTime.Zero;
            // The unit interface type limits which labels may match; 90 s traced to minutes is 90
            // / 60 = 1.5.
            Assert.True(Measurement.TryParse("90 S", typeof(ITimeUnit), out IMeasurement parsed));
            Assert.Equal(1.5, parsed.In(new Minute()), 9);

            // An unknown label makes TryParse return false and leave the out value null, while
            // Parse on the same text throws.
            Assert.False(Measurement.TryParse("12 parsecs", typeof(ILengthUnit), out parsed));
            Assert.Null(parsed);
            Assert.Throws<FormatException>(() => ASLength.Parse("12 parsecs"));
            // A known label of another quantity, here seconds, is refused for a length.
            Assert.False(Measurement<ILengthUnit>.TryParse("12 s", out _));
        }

        [Fact]
        public void ConvertToRewritesInPlaceAndRefusesOtherQuantities()
        {
            var time = ASTime.Create<Second>(90);
            // Conversion changes the unit of the same instance; BaseValue then holds 1.5, the
            // value in minutes, not the 90 it started with.
            Assert.True(time.ConvertTo(new Minute()));
            Assert.IsType<Minute>(time.Unit);
            Assert.Equal(1.5, time.BaseValue, 12);

            // A unit of another quantity returns false and leaves both unit and value as they
            // were.
            Assert.False(time.ConvertTo(new Meter()));
            Assert.Equal(1.5, time.BaseValue, 12);
        }

        [Fact]
        public void ComparisonUsesThePrecisionAcrossUnits()
        {
            // A gap of 0.0000005 m lies inside the default tolerance, so these are equal, while
            // the 0.01 m gap on the next line already counts.
            Assert.True(ASLength.Create<Kilometer>(1) == ASLength.Create<Meter>(1000.0000005));
            Assert.True(ASLength.Create<Meter>(1000.01) > ASLength.Create<Kilometer>(1));
            // With a tolerance of 0.1, 1 against 1.5 is smaller, but 1 against 1.05 differs by
            // only 0.05 and is not.
            Assert.True(ASLength.Create<Meter>(1).SmallerThan(ASLength.Create<Meter>(1.5), 0.1));
            Assert.False(ASLength.Create<Meter>(1).SmallerThan(ASLength.Create<Meter>(1.05), 0.1));
            Assert.True(ASLength.Create<Meter>(0.0000001).IsZero());
        }

        [Fact]
        public void DividingLengthByTimeGivesACompositeThatConvertsToSpeedUnits()
        {
            var distance = ASLength.Create<NauticalMile>(500);
            var time = ASTime.Create<Hour>(2);

            // 500 NM over 2 h keeps both units in the composite, giving 250 NM/hr.
            var speed = Measurement<ILengthUnit>.Divide(distance, time);

            Assert.Equal("NM/hr", speed.Unit.Abrevation);
            Assert.Equal(250, speed.In(new ASSpeedUnit(new NauticalMile(), new Hour())), 9);
            // The parameterless speed unit is metres per second here: 250 × 1852 / 3600 ≈ 128.6.
            Assert.Equal(250 * 1852.0 / 3600, speed.In(new ASSpeedUnit()), 9);
            // Length over length cancels to a unitless ratio with an empty abbreviation.
            Assert.Equal("", (ASLength.Create<Meter>(6) / ASLength.Create<Meter>(3)).Unit.Abrevation);
            Assert.Equal(2, (ASLength.Create<Meter>(6) / ASLength.Create<Meter>(3)).BaseValue);
        }

        // The error texts come from the embedded TextResources.
        [Fact]
        public void ErrorPathsCarryTheResourceTexts()
        {
            var length = ASLength.Create<Meter>(1);

            // Converting into a unit of another quantity throws a plain Exception instead of
            // returning a value.
            var conversion = Assert.Throws<Exception>(() => length.In(new Kilogram()));
            Assert.Equal("The measurement cannot be converted into the requested unit.", conversion.Message);

            var comparison = Assert.Throws<Exception>(() => length.CompareTo(ASMass.Create<Kilogram>(1)));
            Assert.Equal("Measurements with incompatible units cannot be compared.", comparison.Message);
            // Equals with an incompatible quantity returns false where CompareTo throws.
            Assert.False(length.Equals(ASMass.Create<Kilogram>(1)));
        }
    }
}
