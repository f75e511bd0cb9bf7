/*
 * Produces C# source text as strings. GenerateCodeEnumDoubleCodes and GenerateCodeEnumFLT turn
 * dictionary keys into the enum declarations MainlogDoubleCode and FLTCode; the other four methods
 * read the members of those compiled enums through Enum.GetNames and emit, per member, either a
 * read-only string property calling GetNullableValueFromDoubleCodes or
 * GetNullableValueFromFLTCodes, or a matching interface member. New keys therefore reach the
 * property text only after the enum is regenerated and compiled. Each method just returns the
 * text; nothing here compiles or writes it.
 */
using System;
using System.Collections.Generic;
using System.Text;

namespace SelnoTix.Domain.ASFlight.Entity.PPSEXE
{
    public class CodeGenerator
    {
        public static string GenerateCodePropertiesDobleCode()
        {
            StringBuilder s = new StringBuilder();
            s.AppendLine("        #region CodeGenerated properties");
            // Enum.GetNames returns names ordered by underlying value, so properties follow enum
            // order, each preceded by a blank line.
            foreach (string doubleCode in Enum.GetNames(typeof(MainlogDoubleCode)))
            {
                s.AppendLine();
                // Doubled braces are literal braces in AppendFormat, so a member named X gives:
                // public string X { get { return
                // GetNullableValueFromDoubleCodes(MainlogDoubleCode.X); } }
                s.AppendFormat("          public string {0} {{ get {{ return GetNullableValueFromDoubleCodes(MainlogDoubleCode.{0}); }} }}" + Environment.NewLine, doubleCode);
            }
            s.AppendLine("        #endregion CodeGenerated properties");
            return s.ToString();
        }

        public static string GenerateCodePropertiesFLT()
        {
            StringBuilder s = new StringBuilder();
            s.AppendLine("        #region CodeGenerated properties");
            foreach (string doubleCode in Enum.GetNames(typeof(FLTCode)))
            {
                s.AppendLine();
                s.AppendFormat("          public string {0} {{ get {{ return GetNullableValueFromFLTCodes(FLTCode.{0}); }} }}" + Environment.NewLine, doubleCode);
            }
            s.AppendLine("        #endregion CodeGenerated properties");
            return s.ToString();
        }

        public static string GenerateCodeInterFacePropertiesMainLog()
        {
            StringBuilder s = new StringBuilder();
            s.AppendLine("        #region CodeGenerated properties");
            foreach (string doubleCode in Enum.GetNames(typeof(MainlogDoubleCode)))
            {
                s.AppendLine();
                // Interface members carry no access modifier, so a member X becomes just string X
                // { get; }.
                s.AppendFormat("          string {0} {{ get; }}" + Environment.NewLine, doubleCode);
            }
            s.AppendLine("        #endregion CodeGenerated properties");
            return s.ToString();
        }
        public static string GenerateCodeInterFacePropertiesFLTLog()
        {
            StringBuilder s = new StringBuilder();
            s.AppendLine("        #region CodeGenerated properties");
            foreach (string doubleCode in Enum.GetNames(typeof(FLTCode)))
            {
                s.AppendLine();
                s.AppendFormat("          string {0} {{ get; }}" + Environment.NewLine, doubleCode);
            }
            s.AppendLine("        #endregion CodeGenerated properties");
            return s.ToString();
        }
        public static string GenerateCodeEnumDoubleCodes(Dictionary<string, string> doubleCodes)
        {
            StringBuilder s = new StringBuilder();
            s.AppendLine("        /// <summary>");
            s.AppendLine("        /// CodeGenerated using GenerateCodeEnumDoubleCodes()");
            s.AppendLine("        /// </summary>");
            s.AppendLine("        public enum MainlogDoubleCode");
            s.AppendLine("        {");
            // Only the keys are used; the dictionary values are ignored, and members follow the
            // dictionary's enumeration order.
            foreach (string doubleCode in doubleCodes.Keys)
            {
                // Each non-overlapping "@@" is removed left to right, so @@AB becomes AB and @@@A
                // becomes @A; the trailing comma after the last member is legal in C# enums.
                s.AppendFormat("        {0}," + Environment.NewLine, doubleCode.Replace("@@", ""));
            }
            s.AppendLine("        }");
            return s.ToString();
        }

        public static string GenerateCodeEnumFLT(Dictionary<string, string> doubleCodes)
        {
            StringBuilder s = new StringBuilder();
            s.AppendLine("        /// <summary>");
            s.AppendLine("        /// CodeGenerated using GenerateCodeEnumFLT()");
            s.AppendLine("        /// </summary>");
            s.AppendLine("        public enum FLTCode");
            s.AppendLine("        {");
            foreach (string doubleCode in doubleCodes.Keys)
            {
                // Here every single @ is removed, so @@AB and A@B both become AB; keys that
                // collapse to one name give duplicate enum members.
                s.AppendFormat("        {0}," + Environment.NewLine, doubleCode.Replace("@", ""));
            }
            s.AppendLine("        }");
            return s.ToString();
        }
    }
}
