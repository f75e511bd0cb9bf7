using SelnoTix.Utility.ASUnits;
using SelnoTix.Utility.ASUnits.ASMass;
using SelnoTix.Utility.ASUnits.Composite;
using SelnoTix.Utility.ASUnits.Length;
using SelnoTix.Utility.ASUnits.Pressure;
using SelnoTix.Utility.ASUnits.Speed;
using SelnoTix.Utility.ASUnits.Time;
using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Globalization;
using System.Reflection;
using System.Resources;

namespace SelnoTix.Utility.ASUnits
{
  public static class Extensions
  {
    public static ASSpeed ToKnots(this ASTime time, ASLength distance)
    {
      if (time == null)
        throw new ArgumentNullException("time");
      if (distance == null)
        throw new ArgumentNullException("distance");

      ASSpeed speed = Extensions.ConvertToSpeed(distance, time);
      return speed;
    }

    public static ASSpeed ToKnots(this ASLength distance, ASTime time)
    {
      if (distance == null)
        return ASSpeed.Zero();

      ASSpeed speed = Extensions.ConvertToSpeed(distance, time);
      return speed;
    }

    private static ASSpeed ConvertToSpeed(ASLength distance, ASTime time)
    {
      if (distance == null)
        throw new ArgumentNullException("distance");
      if (time == null)
        throw new ArgumentNullException("time");

      distance.ConvertTo(new NauticalMile());
      time.ConvertTo(new Hour());

      double dL = distance.InNauticalMiles();
      double dH = time.In(new Hour(), -1);

      double dKnots = dL / dH;

      ASSpeed speedResult = ASSpeed.Create(dKnots, new NauticalMile(), new Hour());
      return speedResult;
    }

    private static ASFeetFlightLevel InFeetFlightLevels(this ASLength height)
    {
      if (height == null)
        throw new ArgumentNullException(nameof(height));
      ASFeetFlightLevel flightLevel = new ASFeetFlightLevel(height);
      return flightLevel;
    }

    public static double InKnots(this ASSpeed speed)
    {
      if (speed == null)
        return 0.0;
      double dKnots = speed.In(new ASSpeedUnit(new NauticalMile(), new Hour()), -1);
      return dKnots;
    }

    public static double InFeetPerMinute(this ASSpeed speed)
    {
      if (speed == null)
        return 0.0;
      ASSpeedUnit toUnit = new ASSpeedUnit(new Feet(), new Minute());
      double res = speed.In(toUnit, -1);
      return res;
    }

    public static double InNauticalMiles(this ASLength length)
    {
      if (length == null)
        return 0.0;
      double dNauticalMiles = length.In(new NauticalMile(), -1);
      return dNauticalMiles;
    }

    public static double InPounds(this ASMass.ASMass mass)
    {
      if (mass == null)
        return 0.0;
      double dPounds = mass.In(new Pound(), -1);
      return dPounds;
    }

    public static double InMinutes(this ASTime time)
    {
      if (time == null)
        return 0.0;
      double dMinutes = time.In(new Minute(), -1);
      return dMinutes;
    }

    public static double InFeet(this ASLength length)
    {
      if (length == null)
        return 0.0;
      double dFeet = length.In(new Feet(), -1);
      return dFeet;
    }

    public static ASLength InAltitudeFeet(this ASFeetFlightLevel level)
    {
      if (level == null)
        return ASLength.Zero;
      ASLength length = ASLength.Create(new Feet(), level.Level * 100.0);
      return length;
    }

    public static double InMach(this ASSpeed speed)
    {
      if (speed == null)
        return 0.0;
      double knots = speed.InKnots();
      double mach = knots / 666.738661;
      return mach;
    }
  }
}

namespace SelnoTix.Utility.ASUnits
{
  [GeneratedCode("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), DebuggerNonUserCode]
  internal class TextResources
  {
    private static ResourceManager resourceMan;

    private static CultureInfo resourceCulture;

    internal static string ERR_COMPARING_NON_COMPATIBLE_MEASUREMENTS
    {
      get
      {
        return TextResources.ResourceManager.GetString("ERR_COMPARING_NON_COMPATIBLE_MEASUREMENTS", TextResources.resourceCulture);
      }
    }

    internal static string ERR_ILLEGAL_FLIGHTLEVEL
    {
      get
      {
        return TextResources.ResourceManager.GetString("ERR_ILLEGAL_FLIGHTLEVEL", TextResources.resourceCulture);
      }
    }

    internal static string ERR_IMPOSSIBLE_CONVERSION
    {
      get
      {
        return TextResources.ResourceManager.GetString("ERR_IMPOSSIBLE_CONVERSION", TextResources.resourceCulture);
      }
    }

    internal static string ERR_NEGATIVE_VALUE_NOT_ALLOWED
    {
      get
      {
        return TextResources.ResourceManager.GetString("ERR_NEGATIVE_VALUE_NOT_ALLOWED", TextResources.resourceCulture);
      }
    }

    [EditorBrowsable(EditorBrowsableState.Advanced)]
    internal static ResourceManager ResourceManager
    {
      get
      {
        if (TextResources.resourceMan == null)
        {
          ResourceManager resourceManager = new ResourceManager("SelnoTix.Utility.ASUnits.TextResources", typeof(TextResources).Assembly);
          TextResources.resourceMan = resourceManager;
        }
        return TextResources.resourceMan;
      }
    }

    [EditorBrowsable(EditorBrowsableState.Advanced)]
    internal static CultureInfo Culture
    {
      get
      {
        return TextResources.resourceCulture;
      }
      set
      {
        TextResources.resourceCulture = value;
      }
    }

    internal TextResources()
    {
    }
  }
}
