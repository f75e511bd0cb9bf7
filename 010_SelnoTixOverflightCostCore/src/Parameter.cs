/*
 * Describes a parameter the calculation can use: its code, the definition code under which
 * contexts store its value, its data type, its unit and its allowed values. Building AllowedValues
 * throws if a default value is given that is not in the list. IsNumeric covers only
 * DataType.Double, and IsUnknown compares Code with UNKNOWN ignoring case.
 */
using System;
using System.Collections.Generic;

namespace SelnoTix.OverflightCost.Core
{
    public class Parameter
    {
        public const string UNKNOWN = "UNKNOWN";

        public Parameter(string code, string definitionCode, DataType dataType, string unit, IEnumerable<string> allowedValues, string defaultValue)
        {
            Code = code;
            DefinitionCode = definitionCode;
            DataType = dataType;
            Unit = unit;
            AllowedValues = new ListValueCollection(allowedValues, defaultValue);
        }

        public string Code { get; private set; }

        public string DefinitionCode { get; private set; }

        public DataType DataType { get; private set; }

        public string Unit { get; private set; }

        public ListValueCollection AllowedValues { get; private set; }

        public bool IsUnknown => Code.Equals(UNKNOWN, StringComparison.OrdinalIgnoreCase);

        public bool IsString => DataType == DataType.String;

        public bool IsNumeric => DataType == DataType.Double;
    }
}
