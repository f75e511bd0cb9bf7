/*
 * Turns text such as "12.5 kg" into an IMeasurement by matching a number part and a unit label,
 * then resolving the label through a static registry shared by all subclasses. TryParse builds a
 * regex from the culture's separators and runs it once for the value and once for the unit. The
 * unit label is turned into a new unit instance, and that unit creates the measurement. The
 * instance helpers copy unit types from a unit system into a caller's dictionary, keeping the
 * first type seen for each kind of unit.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using SelnoTix.Utility.ASUnits.Composite;
using SelnoTix.Utility.ASUnits.Pressure;
using SelnoTix.Utility.ASUnits.Time;

namespace SelnoTix.Utility.ASUnits
{
  [Serializable()]
  public abstract class Measurement
  {
    /// <summary>
    /// Maps a unit label to a pair of measure type and unit type; lookups here read only the unit
    /// type, which they instantiate.
    /// </summary>
    static ConcurrentDictionary<string, Tuple<Type, Type>> s_RegisteredUnits = new ConcurrentDictionary<string, Tuple<Type, Type>>();
    /// <summary>
    /// Every group is optional, so a match at position 0 always succeeds, possibly empty; "abc"
    /// gives an empty NumberPart and a UnitPart of "abc".
    /// </summary>
    static readonly string r_AbsoluteChars = @"(?<NumberPart>[+]?[\d<GroupSymbol>]*([<CommaSymbol>][\d]*)?)[\s]*(?<UnitPart>[\w]+)?";
    /// <summary>
    /// Same as the absolute pattern, but a leading '-' is also allowed.
    /// </summary>
    static readonly string r_RelativeChars = @"(?<NumberPart>[+-]?[\d<GroupSymbol>]*([<CommaSymbol>][\d]*)?)[\s]*(?<UnitPart>[\w]+)?";

    protected Measurement()
    {
    }

    /// <summary>
    /// Returns false only for a null unit system; each of the five unit kinds that is null is
    /// skipped.
    /// </summary>
    protected virtual bool registerUnitSystemTypes(Dictionary<IUnitType, Type> knownTypes, IUnitSystem unitSystem)
    {
      if (unitSystem == null)
        return false;
      IUnitType lengthUnitType = unitSystem.LengthUnitType;
      if (lengthUnitType != null)
        registerUnits(knownTypes, lengthUnitType.GetUnits());
      IUnitType massUnitType = unitSystem.MassUnitType;
      if (massUnitType != null)
        registerUnits(knownTypes, massUnitType.GetUnits());
      IUnitType pressureUnitType = unitSystem.PressureUnitType;
      if (pressureUnitType != null)
        registerUnits(knownTypes, pressureUnitType.GetUnits());
      IUnitType timeUnitType = unitSystem.TimeUnitType;
      if (timeUnitType != null)
        registerUnits(knownTypes, timeUnitType.GetUnits());
      IUnitType speedUnitType = unitSystem.SpeedUnitType;
      if (speedUnitType != null)
        registerUnits(knownTypes, speedUnitType.GetUnits());
      return true;
    }

    /// <summary>
    /// The first concrete type seen for a unit kind is kept, and later duplicates are ignored.
    /// </summary>
    protected virtual bool registerUnits(Dictionary<IUnitType, Type> knownTypes, IEnumerable<IUnit> units)
    {
      foreach (IUnit unit in units)
      {
        if (!knownTypes.ContainsKey(unit.UnitType))
          knownTypes.Add(unit.UnitType, unit.GetType());
      }
      return true;
    }

    /// <summary>
    /// The number may be missing or unreadable and becomes 0.0, so with a registered "kg", the text
    /// "kg" parses as 0 kg; only an unresolved unit or a wrong interface fails.
    /// </summary>
    public static bool TryParse(string stringValue, Type UnitType, out IMeasurement measure, bool bIsRelative = false, CultureInfo culture = null)
    {
      double dMeasureValue;
      IUnit measurementUnit;
      measure = null;

      if (stringValue == null)
        return false;

      string stringWithoutSpaces = stringValue;
      stringWithoutSpaces = stringWithoutSpaces.Trim();

      var regEx = createMeasureRegex(bIsRelative, culture);

      if (!parseMeasurementValue(stringWithoutSpaces, regEx, out dMeasureValue, culture))
        dMeasureValue = 0.0;
      if (!parseMeasurementUnit(stringWithoutSpaces, regEx, out measurementUnit, culture))
        return false;

      // The resolved unit instance chooses the concrete measurement class.
      measure = measurementUnit.CreateMeasurement(dMeasureValue);
      // A unit interface (ILengthUnit) names the kind asked for; a concrete unit class, as the unit
      // box passes, takes any unit as before.
      if ((UnitType != null) && UnitType.IsInterface && !UnitType.IsInstanceOfType(measurementUnit))
      {
        measure = null;
        return false;
      }
      return true;
    }

    /// <summary>
    /// TryAdd also refuses an existing key, so the first registration of a label wins even under
    /// concurrent calls.
    /// </summary>
    protected static void registerUnit(string unitLabel, Type measureType, Type unitType)
    {
      if (!s_RegisteredUnits.ContainsKey(unitLabel))
        s_RegisteredUnits.TryAdd(unitLabel, new Tuple<Type, Type>(measureType, unitType));
    }

    /// <summary>
    /// Without a culture, "," groups and "." marks decimals; with "." as the group and "," as the
    /// decimal separator, "1.234,5 kg" gives a NumberPart of "1.234,5".
    /// </summary>
    protected static Regex createMeasureRegex(bool bIsRelative, CultureInfo culture)
    {
      string expression;
      if (bIsRelative)
        expression = r_RelativeChars;
      else
        expression = r_AbsoluteChars;

      String groupSymbol = ",";
      String commaSymbol = ".";
      if ((culture != null) && (culture.NumberFormat != null))
      {
        groupSymbol = culture.NumberFormat.NumberGroupSeparator;
        commaSymbol = culture.NumberFormat.NumberDecimalSeparator;
      }
      expression = expression.Replace("<GroupSymbol>", groupSymbol);
      expression = expression.Replace("<CommaSymbol>", commaSymbol);

      Regex regEx = new Regex(expression);
      return regEx;
    }

    protected static bool isRegisteredUnit(string unitLabel, out IUnit unitType)
    {
      unitType = null;
      // The exact key is tried first, then any key equal under current-culture case-insensitive
      // comparison, taking the first that enumeration yields.
      if (!s_RegisteredUnits.ContainsKey(unitLabel))
      {
        var list = (from unit in s_RegisteredUnits
                    where unit.Key.Equals(unitLabel, StringComparison.CurrentCultureIgnoreCase)
                    select unit.Key);

        if (list.Count() == 0)
          return false;
        unitLabel = list.First();
      }
      // Builds a fresh unit through its parameterless constructor on each call.
      unitType = (IUnit)Activator.CreateInstance(s_RegisteredUnits[unitLabel].Item2);
      return true;
    }

    protected static bool parseMeasurementValue(string str, Regex numberExpression, out double measurementValue, CultureInfo culture)
    {
      measurementValue = 0.0;
      // The regex is matched again here and in parseMeasurementUnit; both see the same match at
      // the start of the string.
      Match match = numberExpression.Match(str);
      if (!match.Success)
        return false;
      GroupCollection groups = match.Groups;

      string doubleValue = groups["NumberPart"].Value;
      // With a culture, thousands separators, exponents and surrounding white space are accepted.
      // Without one, double.TryParse uses the invariant culture, matching the ","/"." defaults
      // that the regex was built with.
      if (String.IsNullOrEmpty(doubleValue) || (culture != null) && !double.TryParse(doubleValue, System.Globalization.NumberStyles.AllowDecimalPoint | System.Globalization.NumberStyles.AllowExponent | System.Globalization.NumberStyles.AllowLeadingSign | System.Globalization.NumberStyles.AllowLeadingWhite | System.Globalization.NumberStyles.AllowThousands | System.Globalization.NumberStyles.AllowTrailingWhite, culture.NumberFormat, out measurementValue) || (culture == null) && !double.TryParse(doubleValue, System.Globalization.NumberStyles.Float | System.Globalization.NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out measurementValue))
        return false;
      return true;
    }

    protected static bool parseMeasurementUnit(string str, Regex numberExpression, out IUnit measurementUnit, CultureInfo culture)
    {
      measurementUnit = null;
      Match match = numberExpression.Match(str);
      if (!match.Success)
        return false;
      GroupCollection groups = match.Groups;

      // The unit label is the word that follows the number and optional white space.
      string unitName = groups["UnitPart"].Value;
      if (!isRegisteredUnit(unitName, out measurementUnit))
        return false;
      return true;
    }
  }
}
