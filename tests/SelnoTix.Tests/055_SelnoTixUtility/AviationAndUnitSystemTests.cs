/*
 * Checks the unit library: speeds derived from a distance over a time, feet and metric flight
 * levels, how the aviation helpers treat null operands, which unit types and default units the SI
 * and US systems hand out, and money arithmetic across currencies. Results are compared to a given
 * number of decimals.
 */
using System;
using System.Linq;
using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Currency;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Pressure;
using SelnoTix.Utility.ASUnits.Speed;
using SelnoTix.Utility.ASUnits.Temperature;
using SelnoTix.Utility.ASUnits.Time;
using SelnoTix.Utility.ASUnits.Unit_Systems;
using Xunit;

namespace SelnoTix.Tests.Units
{
    public class AviationAndUnitSystemTests
    {
        [Fact]
        public void DistanceOverTimeGivesKnotsFeetPerMinuteAndMach()
        {
            // 250 nautical miles in 30 minutes give 500 knots.
            ASSpeed speed = ASLength.Create<NauticalMile>(250).ToKnots(ASTime.Create<Minute>(30));

            Assert.Equal(500, speed.InKnots(), 9);
            // Feet per minute are 500 × 1852 m per hour / 60 / 0.3048 m per foot, about 50634.
            Assert.Equal(500 * 1852.0 / 60 / 0.3048, speed.InFeetPerMinute(), 6);
            // Mach divides the knots by 666.738661 here.
            Assert.Equal(500 / 666.738661, speed.InMach(), 9);
            // 250 NM are 463000 m; the feet are turned back into meters for the comparison.
            Assert.Equal(463000, ASLength.Create<NauticalMile>(250).InFeet() * 0.3048, 6);
            // Feet flight level 350 is 35000 ft.
            Assert.Equal(35000, new ASFeetFlightLevel(350).InAltitudeFeet().In<Feet>(), 9);
        }

        [Fact]
        public void MetricFlightLevelAndMachConvert()
        {
            var level = new ASMetricFlightLevel(1010);
            // Metric level 1010 stands for 10100 m, about 33136 ft, which matches Level 331 in
            // hundreds of feet.
            Assert.Equal(331, level.Level);
            Assert.Equal(1010, level.MetricLevel);
            Assert.Equal(10100, level.CalculateStandardAltitude().In<Meter>(), 6);
            // One Mach unit is 340.43 m/s, which is about 661.74 knots.
            Assert.Equal(340.43 * 3600 / 1852, ASSpeed.Create(1, new MachUnit()).InKnots(), 6);
        }

        [Fact]
        public void MissingOperandsOfTheAviationConversions()
        {
            // A null length gives a zero speed, while a null time or a null distance argument
            // throws.
            Assert.True(((ASLength)null).ToKnots(ASTime.Create<Hour>(1)).IsZero());
            Assert.Throws<ArgumentNullException>(() => ((ASTime)null).ToKnots(ASLength.Zero));
            Assert.Throws<ArgumentNullException>(() => ASLength.Zero.ToKnots(null));
            // Reading a null speed or a null length gives 0.
            Assert.Equal(0.0, ((ASSpeed)null).InKnots());
            Assert.Equal(0.0, ((ASLength)null).InNauticalMiles());
        }

        [Fact]
        public void UnitSystemsOfferTheirUnitTypes()
        {
            var si = SIUnitSystem.Instance;
            Assert.Equal("SI", si.Name);
            Assert.IsType<Meter>(si.LengthUnitType.GetDefaultUnit());
            Assert.Contains(si.LengthUnitType.GetUnits(), u => u is NauticalMile);
            Assert.Same(si.LengthUnitType, new NauticalMile().UnitType);
            Assert.IsType<Kilogram>(new Gram().UnitType.GetDefaultUnit());
            // SI time defaults to minutes, not seconds, and SI has no pressure unit type.
            Assert.IsType<Minute>(si.TimeUnitType.GetDefaultUnit());
            Assert.Null(si.PressureUnitType);

            var us = USUnitSystem.Instance;
            Assert.IsType<Feet>(new Feet().UnitType.GetDefaultUnit());
            Assert.IsType<Pound>(us.MassUnitType.GetDefaultUnit());
            // Tonne belongs to the SI system, and hours and seconds share its single time unit
            // type.
            Assert.Same(si, new Tonne().UnitSystem);
            Assert.IsType<Kelvin>(new Kelvin().UnitType.GetDefaultUnit());
            Assert.Same(si.TimeUnitType, new Hour().UnitType);
            Assert.Same(si.TimeUnitType, new Second().UnitType);

            // The currency type lists exactly USD, then EUR.
            Assert.Equal(new[] { "USD", "EUR" }, CurrencyUnitType.Instance.GetUnits().Select(u => u.Abrevation));
            Assert.Same(CurrencyUnitType.Instance, new Euro().UnitType);
        }

        [Fact]
        public void MoneyAddsAndConvertsBetweenCurrencies()
        {
            // Adding null on either side leaves the other operand unchanged: null + 100 USD + 50
            // EUR + null.
            ASMoney total = null;
            total += ASMoney.Create<Dollar>(100);
            total += new ASMoney(50, new Euro());
            total += null;
            // With a euro ratio of 1.0, 50 EUR count as 50 USD, which gives 150.
            Assert.Equal(150, total.In<Dollar>(), 9);
            // Half of the total is 75 when read in euros.
            Assert.Equal(75, (total / 2).In(new Euro(), 2));
            Assert.Equal(1.0, CurrencyConversionRationManager.Instance.GetRatio(new Euro()));
        }
    }
}
