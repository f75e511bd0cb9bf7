/*
 * Turns the first table of a document DataSet into UploadedDocumentInfo objects. Each row's
 * MissionName text is classified into an UploadType, either by marker substrings or by matching an
 * upload type's UploadTypeId. ConvertUploadedDocumentType then maps that to a RecipientTypes
 * value, and a non-empty FlightLogId overrides the classification. GetAdditionalData derives the
 * recipient detail text from the same MissionName or from the flight fields. The upload type
 * instances used for classification come from a list that is built lazily once and then shared
 * process-wide.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

using ASDocumentUpload.Entity;

using SelnoTix.Domain.ASInterfaces.EntityInterfaces.DocumentUpload;
using SelnoTix.Utility.ASStringUtility;

namespace UploadDocuments.ViewModel.Converters
{
  public class DocumentConverter
  {
    /// <summary>
    /// Guards the one-time creation of _availableUploadTypes when several threads read
    /// AvailableUploadTypes at the same time.
    /// </summary>
    private static readonly object AvailableUploadTypes_LockObject = new object();

    /// <summary>
    /// Lower-case markers searched for in the lower-cased MissionName, so matching ignores case.
    /// </summary>
    private const string ACFT_TAIL_TYPE_STRING = "acft tail";
    private const string ACFT_TYPE_TYPE_STRING = "acft type";
    private const string AIRPORT_TYPE_STRING = "airport";
    private const string COMPANY_DOCUMENT_TYPE_STRING = "company document";
    private const string ALL_FLIGHTS_TYPE_STRING = "default";

    /// <summary>
    /// Stays null until the first read of AvailableUploadTypes and is never rebuilt afterwards.
    /// </summary>
    private static IEnumerable<IEDocumentUploadType> _availableUploadTypes;

    /// <summary>
    /// Returns an empty list, never null, when there is no first table or it has no rows; only
    /// Tables[0] is read.
    /// </summary>
    public static IEnumerable<UploadedDocumentInfo> ConvertToDocuments(DataSet documents)
    {
      var converted = new List<UploadedDocumentInfo>();

      // Checked left to right, so each later index is reached only when the earlier parts exist.
      if (documents == null || documents.Tables == null || documents.Tables.Count == 0 || documents.Tables[0] == null
          || documents.Tables[0].Rows == null || documents.Tables[0].Rows.Count == 0)
      {
        return converted;
      }

      foreach (var documentAsObject in documents.Tables[0].Rows)
      {
        // Skips any row enumerator item that is not a DataRow.
        if (!(documentAsObject is DataRow document))
          continue;
        var uploadTypeString = document["MissionName"].ToString(); // can be Mission or AcftReg or Airport or AcftType or "Company Document"
        var uploadedDocument = new EUploadedDocument
        {
          Description = document["Description"].ToString(),
          ExpiresAt = (DateTime)document["ExpiresAt"],
          FlightLogId = document["FlightLogId"].ToString(),
          Guid = document["GUID"].ToString(),
          SchTimeDep = document["SchTimeDep"].ToString(),
          Type = GetUploadType(uploadTypeString, document["SchTimeDep"].ToString()),
          Size = (int)document["Kb"]
        };
        // The raw MissionName is passed on as well, because the airport, tail and type detail text
        // is cut out of it.
        var convertedDocument = ConvertUploadedDocument(uploadedDocument, uploadTypeString);
        if (convertedDocument != null)
        {
          converted.Add(convertedDocument);
        }
      }

      return converted;
    }

    private static UploadedDocumentInfo ConvertUploadedDocument(EUploadedDocument uploadedDocument, String uploadTypeString)
    {
      if (uploadedDocument == null)
      {
        return null;
      }

      // Uses the row's flight fields, not only the classified Type, because a FlightLogId takes
      // priority.
      var upType = ConvertUploadedDocumentType(uploadedDocument.Type, uploadedDocument.FlightLogId, uploadedDocument.SchTimeDep);
      var convertedDocument = new UploadedDocumentInfo
      {
        Description = uploadedDocument.Description,
        Guid = uploadedDocument.Guid,
        Size = uploadedDocument.Size,
        RecipientType = upType,
        AdditionalData = GetAdditionalData(upType, uploadTypeString, uploadedDocument.FlightLogId, uploadedDocument.SchTimeDep),
        ExpiresAt = uploadedDocument.ExpiresAt,
        FlightLogId = uploadedDocument.FlightLogId,
        SchTimeDep =  uploadedDocument.SchTimeDep
      };

      return convertedDocument;
    }

    /// <summary>
    /// Example: for SpecificFlight with FlightLogId "X" and SchTimeDep "Y" the result is "X Y".
    /// Company, all-flights and unselected recipients get an empty string.
    /// </summary>
    private static string GetAdditionalData(RecipientTypes recipientType, string uploadTypeString, string flightLogId, string schTimeDep)
    {
      switch (recipientType)
      {
        case RecipientTypes.Airport:
          return GetAdditionalAirportData(uploadTypeString);

        case RecipientTypes.SpecificAircraftTailNumber:
          return GetAdditionalAircraftTailNumberData(uploadTypeString);

        case RecipientTypes.AircraftType:
          return GetAdditionalAircraftTypeData(uploadTypeString);

        case RecipientTypes.FlightNumber:
          return flightLogId;
        
        case RecipientTypes.SpecificFlight:
          return flightLogId + " " + schTimeDep;

        case RecipientTypes.CompanyDocument:
        case RecipientTypes.AllFlights:
        case RecipientTypes.NotSelected:
        default: return string.Empty;
      }
    }

    private static string GetAdditionalAircraftTailNumberData(String uploadTypeString)
    {
      // The marker position is found in the lower-cased copy but applied to the original string,
      // which keeps the caller's casing in the result.
      var typePosition = uploadTypeString.ToLowerInvariant().IndexOf(ACFT_TAIL_TYPE_STRING, StringComparison.Ordinal);
      if (typePosition < 0)
      {
        return String.Empty;
      }

      // Removes the marker's 9 characters at the found position and trims the rest; "Acft Tail X"
      // gives position 0.
      return uploadTypeString.Stuff(typePosition, ACFT_TAIL_TYPE_STRING.Length, "").Trim();
    }

    private static string GetAdditionalAirportData(String uploadTypeString)
    {
      var typePosition = uploadTypeString.ToLowerInvariant().IndexOf(AIRPORT_TYPE_STRING, StringComparison.Ordinal);
      if (typePosition < 0)
      {
        return String.Empty;
      }

      return uploadTypeString.Stuff(typePosition, AIRPORT_TYPE_STRING.Length, "").Trim();
    }

    private static string GetAdditionalAircraftTypeData(String uploadTypeString)
    {
      var typePosition = uploadTypeString.ToLowerInvariant().IndexOf(ACFT_TYPE_TYPE_STRING, StringComparison.Ordinal);
      if (typePosition < 0)
      {
        return String.Empty;
      }

      return uploadTypeString.Stuff(typePosition, ACFT_TYPE_TYPE_STRING.Length, "").Trim();
    }

    /// <summary>
    /// If flightLogId is non-empty, the uploadedDocumentType argument is ignored: a non-empty
    /// schTimeDep gives SpecificFlight, otherwise FlightNumber.
    /// </summary>
    private static RecipientTypes ConvertUploadedDocumentType(UploadType uploadedDocumentType, string flightLogId, string schTimeDep)
    {
      if (!String.IsNullOrEmpty(flightLogId))
      {
        if (!String.IsNullOrEmpty(schTimeDep))
        {
          return RecipientTypes.SpecificFlight;
        }
        return RecipientTypes.FlightNumber;
      }

      switch (uploadedDocumentType)
      {
        case UploadType.AllFlights: return RecipientTypes.AllFlights;
        case UploadType.Airport: return RecipientTypes.Airport;
        case UploadType.AircraftType: return RecipientTypes.AircraftType;
        case UploadType.SpecificFlight: return RecipientTypes.SpecificFlight;
        case UploadType.Tailnumber: return RecipientTypes.SpecificAircraftTailNumber;
        case UploadType.Company: return RecipientTypes.CompanyDocument;
        case UploadType.FlightNumber: return RecipientTypes.FlightNumber;
        case UploadType.Unknown: return RecipientTypes.NotSelected;
        // Reached only for an UploadType value that has no case above; the whole
        // ConvertToDocuments call then fails.
        default: throw new Exception(string.Format("Error converting Document Type: {0} - type is unknown", uploadedDocumentType));
      }
    }

    public static IEnumerable<IEDocumentUploadType> AvailableUploadTypes
    {
      get
      {
        // The null check and the assignment both run inside the lock, so concurrent first reads
        // share one list.
        lock (AvailableUploadTypes_LockObject)
        {
          if (_availableUploadTypes == null)
          {
            _availableUploadTypes = GetAvailableUploadTypes();
          }

          return _availableUploadTypes;
        }
      }
    }

    /// <summary>
    /// Every call creates new instances; only the AvailableUploadTypes getter calls it, and only
    /// once.
    /// </summary>
    private static IEnumerable<IEDocumentUploadType> GetAvailableUploadTypes()
    {
      return new List<IEDocumentUploadType>
      {
        new EDocumentUploadTypeAllFlights(),
        new EDocumentUploadTypeCompany(),
        new EDocumentUploadTypeFlight(), 
        new EDocumentUploadTypeFlightNumber(), 
        new EDocumentUploadTypeTailNumber(),
        new EDocumentUploadTypeAcftType(),
        new EDocumentUploadTypeAirport()
      };
    }

    /// <summary>
    /// Maps both an explicit Unknown entry and a null lookup result to UploadType.Unknown.
    /// </summary>
    private static UploadType GetUploadType(String missionId, string schTimeDep)
    {
      var documentType = GetUploadTypeByUploadTypeId(missionId, schTimeDep);
      if (documentType != null)
      {
        return documentType.Type;
      }

      return UploadType.Unknown;
    }

    /// <summary>
    /// Marker checks run in a fixed order and the first match wins. For example, text containing
    /// both "airport" and "default" is classified as Airport. FirstOrDefault returns null when no
    /// listed type has the wanted UploadType.
    /// </summary>
    private static IEDocumentUploadType GetUploadTypeByUploadTypeId(String missionId, string schTimeDep)
    {
      if (String.IsNullOrEmpty(missionId))
      {
        return AvailableUploadTypes.FirstOrDefault(u => u.Type == UploadType.Unknown);
      }

      if (missionId.ToLowerInvariant().Contains(ACFT_TAIL_TYPE_STRING))
      {
        return AvailableUploadTypes.FirstOrDefault(u => u.Type == UploadType.Tailnumber);
      }

      if (missionId.ToLowerInvariant().Contains(ACFT_TYPE_TYPE_STRING))
      {
        return AvailableUploadTypes.FirstOrDefault(u => u.Type == UploadType.AircraftType);
      }

      if (missionId.ToLowerInvariant().Contains(AIRPORT_TYPE_STRING))
      {
        return AvailableUploadTypes.FirstOrDefault(u => u.Type == UploadType.Airport);
      }

      if (missionId.ToLowerInvariant().Contains(COMPANY_DOCUMENT_TYPE_STRING))
      {
        return AvailableUploadTypes.FirstOrDefault(u => u.Type == UploadType.Company);
      }

      if (missionId.ToLowerInvariant().Contains(ALL_FLIGHTS_TYPE_STRING))
      {
        return AvailableUploadTypes.FirstOrDefault(u => u.Type == UploadType.AllFlights);
      }

      // Fallback when no marker matches: needs an exact, case-sensitive UploadTypeId match.
      foreach (var type in AvailableUploadTypes)
      {
        if (!type.UploadTypeId.Equals(missionId))
        {
          continue;
        }

        // An empty schTimeDep only matches types that do not use SchTimeDep, and a non-empty one
        // only matches types that do; if none agrees, null is returned.
        if (schTimeDep == "" && !type.SchTimeDepUsed || 
            schTimeDep != "" && type.SchTimeDepUsed )
        {
          return type;
        }
      }
      return null;
    }
  }
}
