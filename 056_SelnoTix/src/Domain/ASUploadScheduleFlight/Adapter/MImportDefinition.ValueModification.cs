/*
 * Rewrites one string value from a dynamic rule object. Each rule property found on the line is
 * applied in a fixed order: extract, remove, replace, insert, then trim. Each step works on the
 * result of the step before it. A line with none of these properties returns the value unchanged.
 * The Replace and Insert helpers are called once for a single entry and once per item for the
 * plural list forms.
 */
using System;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASUploadScheduleFlight.Adapter
{
    public partial class MImportDefinition
    {
        public string ModifyStringValue(string value, dynamic line)
        {
            if (this.PropertyExist(line, "Extract"))
            {
                string operation = "";
                if (this.PropertyExist(line.Extract, "Type"))
                {
                    operation = (string)this.GetValue(line.Extract.Type, "").ToUpper();
                }
                if (this.PropertyExist(line.Extract, "Length"))
                {
                    // A Length outside 0..value.Length skips extraction entirely rather than being
                    // clamped to fit.
                    int intLentgh = (int)this.GetValue(line.Extract.Length, value.Length);
                    if (intLentgh >= 0 && intLentgh <= value.Length)
                    {
                        int intStartIndex = 0;
                        switch (operation)
                        {
                            // RIGHT keeps the last Length characters and LEFT keeps the first, so
                            // "ABCDEF" with Length 2 gives "EF" or "AB".
                            case "RIGHT": value = value.Substring(value.Length - intLentgh); break;
                            case "LEFT": value = value.Substring(0, intLentgh); break;
                            default:
                                if(this.PropertyExist(line.Extract, "StartIndex"))
                                {
                                    intStartIndex = (int)this.GetValue(line.Extract.StartIndex, value.Length);
                                    // StartIndex is 1-based and the slice must fit. For "ABCDEF",
                                    // StartIndex 2 with Length 3 gives 2-1+3=4 ≤ 6, so
                                    // Substring(1,3) yields "BCD". Otherwise, or without a
                                    // StartIndex, the value stays as it is.
                                    if (intStartIndex > 0 && intStartIndex - 1 + intLentgh <= value.Length)
                                    {
                                        value = value.Substring(intStartIndex - 1, intLentgh);
                                    }
                                }
                                break;
                        }
                    }
                }
            }
            if (this.PropertyExist(line, "Remove") && line.Remove.Length > 0)
            {
                value = value.Replace(line.Remove, string.Empty);
            }
            if (this.PropertyExist(line, "Removes"))
            {
                if (line.Removes.Count > 0)
                {
                    foreach (var strRemove in line.Removes)
                    {
                        // Empty entries are skipped because String.Replace throws on an empty
                        // search string.
                        if (strRemove.Length > 0)
                        {
                            value = value.Replace(strRemove, string.Empty);
                        }
                    }
                }
            }
            if (this.PropertyExist(line, "Replace"))
            {
                value = this.Replace(value, line.Replace);
            }
            if (this.PropertyExist(line, "Replaces"))
            {
                if (line.Replaces.Count > 0)
                {
                    foreach (var item in line.Replaces)
                    {
                        value = this.Replace(value, item);
                    }
                }
            }
            if (this.PropertyExist(line, "Insert"))
            {
                value = this.Insert(value, line.Insert);
            }
            if (this.PropertyExist(line, "Inserts"))
            {
                if (line.Inserts.Count > 0)
                {
                    foreach (var item in line.Inserts)
                    {
                        value = this.Insert(value, item);
                    }
                }
            }
            if (this.PropertyExist(line, "Trim"))
            {
                // A non-empty Trim string is used as a set of characters stripped from both ends.
                // An empty one falls back to trimming whitespace.
                if (line.Trim.Length > 0)
                {
                    char[] listTrimCharacters = line.Trim.ToCharArray();
                    value = value.Trim(listTrimCharacters);
                }
                else
                {
                    value = value.Trim();
                }
            }
            return value;
        }
    }
}
