/*
 * Holds one stored route record and converts it to and from a fixed-width text line. The string
 * constructor calls Initialize, which cuts the line at fixed offsets into trimmed properties.
 * Initialize turns blank or malformed date columns into MinValue or MaxValue sentinels and fills a
 * blank unique id with a new GUID. GetStoredRouteFileLine writes the same fields back through
 * MakeField at the same widths, and GetDateTimeString turns those sentinels back into blanks so a
 * round trip keeps them. SetValue lets callers assign a subset of the properties by name, and the
 * Route and ValidateError setters keep the value they replace in OldRoute and OldValidateError.
 */
using System;
using System.Text;
using SelnoTix.Legacy.MapItems;
using SelnoTix.Domain.ASRoute.Attributes;
using SelnoTix.Utility.ASStringUtility;

namespace SelnoTix.Domain.ASRoute.Entity
{
    public class ClsRouteListItem
    {
        [DoNotImport]
        public bool Selected { get; set; }

        /// <summary>
        /// Starts empty, so the first assignment, whether from Initialize or the ten-argument
        /// constructor, records an empty OldRoute rather than null.
        /// </summary>
        private string _route = "";
        public string Route
        {
            get
            {
                return _route;
            }
            set
            {
                // Captures the value being replaced before overwriting it; after several sets
                // OldRoute holds only the value from just before the last one.
                OldRoute = _route;
                _route = value;
            }
        }

        /// <summary>
        /// Tri-state: Initialize sets null for a blank flag column, true only for "1" and false for
        /// any other character; GetStoredRouteFileLine writes these back as a space, "1" and "0".
        /// </summary>
        [DoNotImport]
        public bool? Failed { get; set; }

        [DoNotImport]
        public Nullable<bool> OldFailed { get; set; }

        public string Flightlevel { get; set; }

        [DoNotImport]
        public string CruiseFlightlevel { get; set; }

        /// <summary>
        /// Only the ten-argument constructor sets Id, so items built by the parameterless or
        /// line-parsing constructors keep -1.
        /// </summary>
        [DoNotImport]
        public int Id { get; set; } = -1;

        private string _validateError;
        [DoNotImport]
        public string ValidateError
        {
            get
            {
                return _validateError;
            }
            set
            {
                // Same old-value capture as Route; since _validateError starts null, a freshly
                // parsed item ends with OldValidateError null and ValidateError empty.
                OldValidateError = _validateError;
                _validateError = value;
            }
        }

        [DoNotImport]
        public string OldValidateError { get; set; }

        [DoNotImport]
        public string ValidForNAVCycle { get; set; }

        public string Adep { get; set; } = "";

        public string Dest { get; set; } = "";

        [DoNotImport]
        public string OldRoute { get; set; } = "";

        [DoNotImport]
        public string PPSName { get; set; } = "";

        public string RouteName { get; set; } = "";

        [DoNotImport]
        public string Source { get; set; } = "";

        /// <summary>
        /// When parsed, Initialize rounds the five-character column, so a column of 123.6 becomes
        /// 124; SetValue stores its converted double unrounded, and the writer rounds again on
        /// output.
        /// </summary>
        public double Dist { get; set; }

        /// <summary>
        /// MinValue marks a missing start date: Initialize uses it for a blank or unparsable column
        /// and GetDateTimeString writes it back as blanks.
        /// </summary>
        public DateTime ValidFrom { get; set; } = DateTime.MinValue;

        /// <summary>
        /// Keeps only the date part; any time of day is dropped here and in the stored line.
        /// </summary>
        [DoNotImport]
        public string ValidFromString => ValidFrom.ToString("yyyyMMdd");

        /// <summary>
        /// MaxValue marks a missing end date in the same way MinValue does for ValidFrom.
        /// </summary>
        public DateTime ValidTo { get; set; } = DateTime.MaxValue;

        [DoNotImport]
        public string ValidToString => ValidTo.ToString("yyyyMMdd");

        [DoNotImport]
        public DateTime OprValidFrom { get; set; } = DateTime.MinValue;

        [DoNotImport]
        public string OprValidFromString => OprValidFrom.ToString("yyyyMMdd");

        [DoNotImport]
        public DateTime OprValidTo { get; set; } = DateTime.MaxValue;

        [DoNotImport]
        public string OprValidToString => OprValidTo.ToString("yyyyMMdd");

        public string Alt1 { get; set; } = "";

        public string Alt1FL { get; set; } = "";

        public string Alt2 { get; set; } = "";

        public string Alt2FL { get; set; } = "";

        public string Remarks { get; set; } = "";

        public string MinFL { get; set; } = "";

        public string MaxFL { get; set; } = "";

        public string DOW { get; set; } = "";

        /// <summary>
        /// Uses the same MinValue sentinel as ValidFrom for a blank or unparsable column.
        /// </summary>
        public DateTime DOLF { get; set; } = DateTime.MinValue;

        [DoNotImport]
        public string DOLFString =>  DOLF.ToString("yyyyMMdd");

        public string RouteType { get; set; } = "";

        public string RouteVariant { get; set; } = "";

        /// <summary>
        /// Read from a 36-character column; when that column is blank a new GUID string, itself 36
        /// characters, is generated.
        /// </summary>
        public string RouteUniqueId { get; set; } = "";
        
        public string SIDIdent { get; set; } = "";
        
        public string STARIdent { get; set; } = "";

        [DoNotImport]
        public clsMapItem DepPoint { get; set; }

        public bool SaveCopy { get; set; }

        /// <summary>
        /// Null when its single-character column is blank; the encoding is the same as for Failed.
        /// </summary>
        public bool? UseSpecifiedATCRoutingForFiling { get; set; }

        public ClsRouteListItem()
        {
        }

        /// <summary>
        /// Route and ValidateError pass through their setters here, so OldRoute becomes empty and
        /// OldValidateError null.
        /// </summary>
        public ClsRouteListItem(string source, int id, string adep, string dest, string route, string ppsName, string flightlevel, string validForNAVCycle, string validateError, string routeName) : this()
        {
            Source = source;
            Id = id;
            Adep = adep;
            Dest = dest;
            Route = route;
            PPSName = ppsName;
            Flightlevel = flightlevel;
            ValidForNAVCycle = validForNAVCycle;
            ValidateError = validateError;
            RouteName = routeName;
        }

        /// <summary>
        /// Delegates every other field to the ten-argument constructor, then sets DepPoint.
        /// </summary>
        public ClsRouteListItem(string source, int id, string adep, string dest, string route, string ppsName, string flightlevel, string validForNAVCycle, string validateError, string routeName, clsMapItem depPoint) : this(source, id, adep, dest, route, ppsName, flightlevel, validForNAVCycle, validateError, routeName)
        {
            DepPoint = depPoint;
        }

        /// <summary>
        /// Expects a line laid out as GetStoredRouteFileLine writes it.
        /// </summary>
        public ClsRouteListItem(string ppsStoredRoute)
        {
            Initialize(ppsStoredRoute);
        }

        private void Initialize(string ppsStoredRoute)
        {
            try
            {
                // The line must be at least 300 characters long, because the fixed-offset reads
                // and the later Substring(300) throw ArgumentOutOfRangeException on a shorter
                // line; the catch at the end rewraps that exception.
                RouteUniqueId = ppsStoredRoute.Substring(167, 36).Trim();

                if (string.IsNullOrEmpty(RouteUniqueId))
                {
                    RouteUniqueId = Guid.NewGuid().ToString();
                }

                Adep = ppsStoredRoute.Substring(0, 5).Trim();
                Dest = ppsStoredRoute.Substring(5, 5).Trim();
                // The 15-character block holds a 10-character name, a one-character type and a
                // one-character variant; TrimEnd keeps leading spaces so the positions inside the
                // block stay aligned.
                var routeTypeAndVariant = ppsStoredRoute.Substring(10, 15).TrimEnd();
                
                if (string.IsNullOrEmpty(routeTypeAndVariant))
                {
                    RouteName = "";
                }
                else if (routeTypeAndVariant.Length >= 10)
                {
                    // For example, a block "NAME01    AB" gives RouteName "NAME01", RouteType "A"
                    // and RouteVariant "B"; with exactly ten characters only the name is set.
                    RouteName = routeTypeAndVariant.Substring(0, 10).Trim();
                    if (routeTypeAndVariant.Length >= 11)
                    {
                        RouteType = routeTypeAndVariant.Substring(10, 1).Trim();
                    }
                    if (routeTypeAndVariant.Length >= 12)
                    {
                        RouteVariant = routeTypeAndVariant.Substring(11, 1).Trim();
                    }
                }
                else
                {
                    // Fewer than ten characters means there is no type or variant, so those keep
                    // their current values.
                    RouteName = routeTypeAndVariant.Trim();
                }
                
                // Each column starts where the previous one ends: 25 Flightlevel, 30 and 35 the
                // first alternate and its level, 40 and 45 the second, 50 Remarks (30 wide), 80
                // MinFL, 85 MaxFL and 90 DOW (10 wide).
                Flightlevel = ppsStoredRoute.Substring(25, 5).Trim();
                Alt1 = ppsStoredRoute.Substring(30, 5).Trim();
                Alt1FL = ppsStoredRoute.Substring(35, 5).Trim();
                Alt2 = ppsStoredRoute.Substring(40, 5).Trim();
                Alt2FL = ppsStoredRoute.Substring(45, 5).Trim();
                Remarks = ppsStoredRoute.Substring(50, 30).Trim();
                MinFL = ppsStoredRoute.Substring(80, 5).Trim();
                MaxFL = ppsStoredRoute.Substring(85, 5).Trim();
                DOW = ppsStoredRoute.Substring(90, 10).Trim();

                // Date columns are ten wide and hold yyyyMMdd or yyMMdd after trimming; a blank
                // column goes straight to the sentinel, and any other text goes through
                // GetDateTimeFromStringValue with the same sentinel as its fallback.
                var dolfString = ppsStoredRoute.Substring(100, 10).Trim();
                if (string.IsNullOrEmpty(dolfString))
                {
                    DOLF = DateTime.MinValue;
                }
                else
                {
                    DOLF = GetDateTimeFromStringValue(dolfString, DateTime.MinValue);
                }

                var validFromString = ppsStoredRoute.Substring(110, 10).Trim();
                if (string.IsNullOrEmpty(validFromString))
                {
                    ValidFrom = DateTime.MinValue;
                }
                else
                {
                    ValidFrom = GetDateTimeFromStringValue(validFromString, DateTime.MinValue);
                }

                var validToString = ppsStoredRoute.Substring(120, 10).Trim();
                if (string.IsNullOrEmpty(validToString))
                {
                    ValidTo = DateTime.MaxValue;
                }
                else
                {
                    ValidTo = GetDateTimeFromStringValue(validToString, DateTime.MaxValue);
                }

                ValidForNAVCycle = ppsStoredRoute.Substring(130, 10).Trim();

                var oprValidFromString = ppsStoredRoute.Substring(140, 10).Trim();
                if (string.IsNullOrEmpty(oprValidFromString))
                {
                    OprValidFrom = DateTime.MinValue;
                }
                else
                {
                    OprValidFrom = GetDateTimeFromStringValue(oprValidFromString, DateTime.MinValue);
                }

                var oprValidToString = ppsStoredRoute.Substring(150, 10).Trim();
                if (string.IsNullOrEmpty(oprValidToString))
                {
                    OprValidTo = DateTime.MaxValue;
                }
                else
                {
                    OprValidTo = GetDateTimeFromStringValue(oprValidToString, DateTime.MaxValue);
                }

                var distanceString = ppsStoredRoute.Substring(160, 5).Trim();

                if (string.IsNullOrEmpty(distanceString))
                {
                    Dist = 0.0;
                }
                else
                {
                    // Math.Round rounds halves to even, so 2.5 gives 2; non-numeric text gives 0.
                    Dist = distanceString.IsNumeric() ? Convert.ToInt32(Math.Round(Convert.ToDouble(distanceString), 0)) : 0;
                }

                // Column 165 holds the flag, column 166 is the padding written by the two-wide
                // field in GetStoredRouteFileLine, and the id follows at 167.
                Failed = GetNullableBoolFromString(ppsStoredRoute.Substring(165, 1).Trim());
                
                // Columns 203, 205 and 214 hold single separator spaces, so this flag sits at 204,
                // SIDIdent at 206 and STARIdent at 215.
                UseSpecifiedATCRoutingForFiling = GetNullableBoolFromString(ppsStoredRoute.Substring(204, 1).Trim());
                
                SIDIdent = ppsStoredRoute.Substring(206, 8).Trim();
                STARIdent = ppsStoredRoute.Substring(215, 8).Trim();

                // Everything from column 300 to the end of the line is route text; the blanks
                // before it are trimmed, so the route may start anywhere at or after 300.
                Route = ppsStoredRoute.Substring(300).Trim();

                // Clearing the message also moves the previous value into OldValidateError.
                ValidateError = "";
            }
            catch (Exception ex)
            {
                // Rewrapping loses the original exception type; the new message carries the
                // original's full text, including its stack trace.
                throw new Exception(ex.ToString());
            }
        }

        public string GetStoredRouteFileLine()
        {
            try
            {
                // Builds the block that Initialize splits apart: 10 characters for the name, then
                // 1 each for type and variant, padded to 15 by the next call.
                var routeTypeAndVariant = MakeField(RouteName, 10);

                routeTypeAndVariant += MakeField(RouteType, 1);

                routeTypeAndVariant += MakeField(RouteVariant, 1);

                var stringBuilder = new StringBuilder();
                // These widths mirror the offsets read in Initialize. The ?? guards matter because
                // MakeField returns an empty string for null instead of spaces, which would shift
                // every later column.
                stringBuilder.AppendFormat("{0}{1}{2}{3}", MakeField(Adep, 5), MakeField(Dest, 5),
                    MakeField(routeTypeAndVariant, 15), MakeField(Flightlevel ?? "", 5));
                stringBuilder.AppendFormat("{0}{1}{2}{3}", MakeField(Alt1, 5), MakeField(Alt1FL, 5),
                    MakeField(Alt2, 5), MakeField(Alt2FL, 5));
                stringBuilder.AppendFormat("{0}{1}{2}{3}", MakeField(Remarks, 30), MakeField(MinFL, 5),
                    MakeField(MaxFL, 5), MakeField(DOW, 10));

                // Sentinel dates become empty strings that MakeField pads to ten spaces, and
                // Initialize reads those back as the same sentinel.
                var dolfStringValue = GetDateTimeString(DOLF, DateTime.MinValue);
                var validFromStringValue = GetDateTimeString(ValidFrom, DateTime.MinValue);
                var validToStringValue = GetDateTimeString(ValidTo, DateTime.MaxValue);

                stringBuilder.AppendFormat("{0}{1}{2}{3}", MakeField(dolfStringValue, 10),
                    MakeField(validFromStringValue, 10), MakeField(validToStringValue, 10),
                    MakeField(ValidForNAVCycle ?? "", 10));

                var oprValidFromStringValue = GetDateTimeString(OprValidFrom, DateTime.MinValue);
                var oprValidToStringValue = GetDateTimeString(OprValidTo, DateTime.MaxValue);

                // Distance is right-aligned in five columns, so 124 is written as two spaces
                // followed by "124".
                stringBuilder.AppendFormat("{0}{1}{2}", MakeField(oprValidFromStringValue, 10),
                    MakeField(oprValidToStringValue, 10),
                    MakeField(Convert.ToInt32(Math.Round(Dist, 0)).ToString(), 5, true));

                var failedStringValue = GetBoolString(Failed);

                // Two columns for a one-character flag leave a space at 166, so the 36-character
                // id lands at 167, where Initialize reads it.
                stringBuilder.AppendFormat("{0}{1}", MakeField(failedStringValue, 2), MakeField(RouteUniqueId, 36));

                var useSpecifiedAtcRoutingForFilingStringValue = GetBoolString(UseSpecifiedATCRoutingForFiling);

                stringBuilder.AppendFormat("{0}{1}", MakeField(" ", 1), MakeField(useSpecifiedAtcRoutingForFilingStringValue, 1));

                stringBuilder.AppendFormat("{0}{1}", MakeField(" ", 1), MakeField(SIDIdent, 8));

                stringBuilder.AppendFormat("{0}{1}", MakeField(" ", 1), MakeField(STARIdent, 8));

                // With every field at its width the header ends at 223, so the padding is 1000 -
                // 680 - 223 = 97 spaces and the route starts at 320. MakeField never truncates, so
                // an over-long value shifts the later columns and shrinks this count; a negative
                // count makes PadRight throw.
                var nextsectionStart = 680;                

                stringBuilder.AppendFormat("{0}", MakeField(" ", 1000 - nextsectionStart - stringBuilder.Length));

                // The route is padded to 678 characters, so a route that fits gives a line of 320
                // + 678 = 998 characters; a longer route is written in full.
                stringBuilder.AppendFormat("{0}", MakeField(Route, nextsectionStart - 2));

                return stringBuilder.ToString();
            }
            catch (Exception ex)
            {
                throw new Exception(ex.ToString());
            }
        }

        /// <summary>
        /// Writes a space, "0" or "1"; GetNullableBoolFromString reverses this, reading any
        /// character other than "1" as false.
        /// </summary>
        private string GetBoolString(Nullable<bool> boolValue)
        {
            if (!boolValue.HasValue)
            {
                return " ";
            }
            else
            {
                if (!boolValue.Value)
                {
                    return "0";
                }
                else
                {
                    return "1";
                }
            }
        }

        /// <summary>
        /// Compares against the sentinel the caller passes, so MinValue is blanked for start dates
        /// and MaxValue for end dates; any other value, including the opposite sentinel, is written
        /// as yyyyMMdd.
        /// </summary>
        private string GetDateTimeString(DateTime dateTime, DateTime defaultDateTime)
        {
            if (dateTime == defaultDateTime)
            {
                return string.Empty;
            }

            return dateTime.ToString("yyyyMMdd");
        }

        /// <summary>
        /// Sets the property whose name matches fieldName regardless of case and ignores unknown
        /// names. Date fields change only when value is a boxed DateTime, and Dist only when its
        /// text is numeric; otherwise those properties stay as they were. Route goes through its
        /// setter and updates OldRoute. A null value throws on ToString for the string fields, and
        /// the error comes out rewrapped.
        /// </summary>
        public void SetValue(string fieldName, object value)
        {
            try
            {
                var upperFieldName = fieldName.ToUpperInvariant();   
                
                if (string.Equals(upperFieldName, "RouteName".ToUpper(), StringComparison.Ordinal))
                {
                    RouteName = value.ToString();
                }
                else if (string.Equals(upperFieldName, "RouteType".ToUpper(), StringComparison.Ordinal))
                {
                    RouteType = value.ToString();
                }
                else if (string.Equals(upperFieldName, "RouteVariant".ToUpperInvariant(), StringComparison.Ordinal))
                {
                    RouteVariant = value.ToString();
                }
                else if (string.Equals(upperFieldName, "Adep".ToUpper(), StringComparison.Ordinal))
                {
                    Adep = value.ToString();
                }
                else if (string.Equals(upperFieldName, "Dest".ToUpper(), StringComparison.Ordinal))
                {
                    Dest = value.ToString();
                }
                else if (string.Equals(upperFieldName, "Route".ToUpper(), StringComparison.Ordinal))
                {
                    this.Route = value.ToString();
                }
                else if (string.Equals(fieldName, "Remarks", StringComparison.CurrentCultureIgnoreCase))
                {
                    Remarks = value.ToString();
                }
                else if (string.Equals(upperFieldName, "Alt1".ToUpper(), StringComparison.Ordinal))
                {
                    Alt1 = value.ToString();
                }
                else if (string.Equals(upperFieldName, "Alt1FL".ToUpper(), StringComparison.Ordinal))
                {
                    Alt1FL = value.ToString();
                }
                else if (string.Equals(upperFieldName, "Alt2".ToUpper(), StringComparison.Ordinal))
                {
                    Alt2 = value.ToString();
                }
                else if (string.Equals(upperFieldName, "Alt2FL".ToUpper(), StringComparison.Ordinal))
                {
                    Alt2FL = value.ToString();
                }
                else if (string.Equals(upperFieldName, "DOW".ToUpper(), StringComparison.Ordinal))
                {
                    DOW = value.ToString();
                }
                else if (string.Equals(upperFieldName, "DOLF".ToUpper(), StringComparison.Ordinal))
                {
                    if (value is DateTime)
                    {
                        var newDate = (DateTime)value;
                        DOLF = newDate;
                    }
                }
                else if (string.Equals(upperFieldName, "Dist".ToUpperInvariant(), StringComparison.Ordinal))
                {
                    if (value.ToString().IsNumeric())
                    {
                        Dist = Convert.ToDouble(value);
                    }
                }
                else if (string.Equals(upperFieldName, "Flightlevel".ToUpperInvariant(), StringComparison.Ordinal))
                {
                    Flightlevel = value.ToString();
                }
                else if (string.Equals(upperFieldName, "MinFL".ToUpperInvariant(), StringComparison.Ordinal))
                {
                    MinFL = value.ToString();
                }
                else if (string.Equals(upperFieldName, "MaxFL".ToUpper(), StringComparison.Ordinal))
                {
                    MaxFL = value.ToString();
                }
                else if (string.Equals(upperFieldName, "ValidFrom".ToUpperInvariant(), StringComparison.Ordinal))
                {
                    if (value is DateTime)
                    {
                        var newDate = (DateTime)value;
                        ValidFrom = newDate;
                    }
                }
                else if (string.Equals(upperFieldName, "ValidTo".ToUpperInvariant(), StringComparison.Ordinal))
                {
                    if (value is DateTime)
                    {
                        var newDate = (DateTime)value;
                        ValidTo = newDate;
                    }
                }
            }
            catch (Exception ex)
            {
                throw new Exception(ex.ToString());
            }
        }

        /// <summary>
        /// Accepts only numeric text of length 8 (yyyyMMdd) or 6 (yyMMdd, with the year always
        /// placed in the 2000s). Anything else returns the fallback, as does a digit string that is
        /// not a real date such as month 13, because the DateTime constructor throws and the catch
        /// swallows the error.
        /// </summary>
        private DateTime GetDateTimeFromStringValue(string dateTimeString, DateTime valueIfStringIsInvalid)
        {
            DateTime returnValue = valueIfStringIsInvalid;

            if (!dateTimeString.IsNumeric())
            {
                return returnValue;
            }

            if (dateTimeString.Length != 8 && dateTimeString.Length != 6)
            {
                return returnValue;
            }

            switch (dateTimeString.Length)
            {
                case (6):
                    {
                        try
                        {
                            returnValue = new DateTime(Convert.ToInt32("20" + dateTimeString.Substring(0, 2)), Convert.ToInt32(dateTimeString.Substring(2, 2)), Convert.ToInt32(dateTimeString.Substring(4, 2)));
                        }
                        catch
                        {
                            returnValue = valueIfStringIsInvalid;
                        }
                    }
                    break;
                case 8:
                    {
                        try
                        {
                            returnValue = new DateTime(Convert.ToInt32(dateTimeString.Substring(0, 4)), Convert.ToInt32(dateTimeString.Substring(4, 2)), Convert.ToInt32(dateTimeString.Substring(6, 2)));
                        }
                        catch
                        {
                            returnValue = valueIfStringIsInvalid;
                        }
                    }
                    break;
            }

            return returnValue;
        }

        /// <summary>
        /// Returns null for empty text and true only for exactly "1"; "0" or any other text gives
        /// false.
        /// </summary>
        private bool? GetNullableBoolFromString(string nullableBoolString)
        {
            if (string.IsNullOrEmpty(nullableBoolString))
            {
                return null;
            }

            return nullableBoolString == "1";
        }

        /// <summary>
        /// Left-aligned form with no text qualifier.
        /// </summary>
        public string MakeField(string Value, int Length)
        {
            try
            {
                return MakeField(Value, Length, false);
            }           
            catch (Exception ex)
            {
                throw new Exception(ex.ToString());
            }
        }

        public string MakeField(string Value, int Length, bool RightAlign)
        {
            try
            {
                return MakeField(Value, Length, RightAlign, "");
            }            
            catch (Exception ex)
            {
                throw new Exception(ex.ToString());
            }
        }

        /// <summary>
        /// Pads value with spaces to at least length characters and never truncates; right
        /// alignment pads on the left. A null value returns an empty string with no padding and no
        /// qualifier. A non-empty textQualifier is added at both ends of the padded text, so the
        /// width grows by twice its length.
        /// </summary>
        public string MakeField(string value, int length, bool rightAlign, string textQualifier)
        {            
            string returnstring = "";            
            try
            {
                if (value == null)
                {
                    return string.Empty;
                }

                if (rightAlign)
                {
                    returnstring = value.PadLeft(length);
                }
                else
                {
                    returnstring = value.PadRight(length);
                }

                if (textQualifier != "")
                {
                    returnstring = textQualifier + returnstring + textQualifier;
                }

                return returnstring;
            }
            catch (Exception ex)
            {
                throw new Exception(ex.ToString());
            }

        }
    }
}
