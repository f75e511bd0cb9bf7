/*
 * Reads the Description column of every DataRow in a DataSet's first table into StandardDocument
 * objects. It returns an empty list, not null, for a null DataSet, a missing first table or an
 * empty one. Rows are neither filtered nor deduplicated, and other columns are ignored.
 */
using System.Collections.Generic;
using System.Data;

namespace UploadDocuments.ViewModel.Converters
{
  public class StandardDocumentConverter
  {
    public static IEnumerable<StandardDocument> ConvertToStandardDocuments(DataSet standardDocumentList)
    {
      var converted = new List<StandardDocument>();

      if (standardDocumentList == null || standardDocumentList.Tables == null || standardDocumentList.Tables.Count == 0 || standardDocumentList.Tables[0] == null
          || standardDocumentList.Tables[0].Rows == null || standardDocumentList.Tables[0].Rows.Count == 0)
      {
        return converted;
      }

      foreach (var documentAsObject in standardDocumentList.Tables[0].Rows)
      {
        if (!(documentAsObject is DataRow document))
          continue;
        var standardDocument = new StandardDocument
        {
          Description = document["Description"].ToString()
        };

        converted.Add(standardDocument);
      }

      return converted;
    }
  }
}
