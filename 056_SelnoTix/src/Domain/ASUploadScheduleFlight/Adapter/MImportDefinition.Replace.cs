using System;
using System.Collections.Generic;
using System.Xml.Linq;
using SelnoTix.Domain.ASUploadScheduleFlight.Exceptions;

namespace SelnoTix.Domain.ASUploadScheduleFlight.Adapter
{
    public partial class MImportDefinition
    {
        #region property ({Recordtype="detail"}|{MapPath="VOUCHER_ID"})

        /// <summary>
        ///   This function is reserved to replace place holders with actual values in Scheduled flight file.
        /// </summary>
        /// <param Name="value">The value to be search in.</param>
        /// <param Name="rline">The R line.</param>
        /// <returns>The replaced string</returns>
        private string Replace(string value, dynamic rline)
        {
            // A swap happens only when the line defines both Search and Replace; otherwise the
            // value is returned unchanged.
            if (PropertyExist(rline, "Search") && PropertyExist(rline, "Replace"))
            {
                if (PropertyExist(rline, "StartIndex"))
                {
                    // StartIndex is 1-based. For example, StartIndex 3 becomes index 2, and
                    // GetValue falls back to 1 (index 0).
                    int index = GetValue(rline.StartIndex, 1) - 1;
                    // Only the first occurrence of Search counts. If Search appears earlier than
                    // index, no swap is made at all.
                    if (index <= value.Length && !string.IsNullOrWhiteSpace(value) && value.IndexOf(rline.Search) == index)
                    {
                        value = value.Remove(index, rline.Search.Length)
                            .Insert(index, rline.Replace);
                    }
                }
                else
                {
                    // Without StartIndex, every occurrence of Search is replaced.
                    value = value.Replace(rline.Search, rline.Replace);
                }
            }

            return value;
        }

        #endregion
    }
}
