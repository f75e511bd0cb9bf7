/*
 * Applies an import line's insert rules to a string: literal Text and then a named upload setting
 * can each be inserted at the line's 1-based StartIndex, and the second insert works on the result
 * of the first.
 */
using System;
using System.IO;


namespace SelnoTix.Domain.ASUploadScheduleFlight.Adapter
{
    #region - Class Declaration -
    // *****************************************************************************
    // Class:		MImportDefinition
    // SubSystem:	ASUploadScheduleFlight
    // Filename:	ASUploadScheduleFlight\Adapter\MImportDefinition.cs
    // File Type:	C#
    // Template:	Maping.cst v. 1.00.01
    // Generated:	2015/12/03  12:16:58
    // *****************************************************************************

    #endregion
    public partial class MImportDefinition
    {
        private string Insert(string value, dynamic iline)
        {
            if (PropertyExist(iline, "Text") && !String.IsNullOrWhiteSpace(iline.Text))
            {
                // Without StartIndex the insert goes at the front; the stored position is 1-based,
                // so StartIndex 3 on "ABCD" with Text "x" gives index 2 and "ABxCD".
                int nStartIndex = 0;
                if (PropertyExist(iline, "StartIndex"))
                {
                    nStartIndex = GetValue(iline.StartIndex, 1) - 1;
                }
                // An index equal to the length appends (StartIndex 5 on "ABCD"); a larger index
                // leaves the value unchanged.
                if (nStartIndex <= value.Length)
                    value = value.Insert(nStartIndex, iline.Text);

            }
            if (PropertyExist(iline, "TextFromUploadSettings") && !String.IsNullOrWhiteSpace(iline.TextFromUploadSettings))
            {
                int nTextStartIndex = 0;
                if (PropertyExist(iline, "StartIndex"))
                {
                    nTextStartIndex = GetValue(iline.StartIndex, 1) - 1;
                }
                if (nTextStartIndex <= value.Length)
                {
                    string sInsertValue = "";
                    // Key matching ignores case; an unknown key leaves sInsertValue empty, so the
                    // value comes back unchanged.
                    switch ((string)iline.TextFromUploadSettings.ToUpper())
                    {
                        case "CUSTOMERICAO":
                            sInsertValue = Settings.CustomerId;
                            break;
                        case "PPSNAME":
                            sInsertValue = Settings.PPSName;
                            break;
                    }
                    value = value.Insert(nTextStartIndex, sInsertValue);
                }
            }
            return value;
        }
    }
}
