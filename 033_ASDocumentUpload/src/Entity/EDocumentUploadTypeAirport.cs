/*
 * Upload-target type for airports, addressed by ICAO or IATA code. Typed recipients may contain
 * '*' as a wildcard, which is stored as '%' in the item's AirportIcao field and turned back into
 * '*' by EUploadedDocument.TypeKey. Validation checks each comma-separated tag and reports the
 * first invalid one, or returns an empty string.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.DocumentUpload;
using System.Runtime.Serialization;
using System.Xml.Serialization;
using System;
using System.Data;
using ASDocumentUpload.Adapter;
using SelnoTix.Utility.ASAviationCodes.IATA;
using SelnoTix.Utility.ASAviationCodes.ICAO;

namespace ASDocumentUpload.Entity {
  [DataContract]
  public class EDocumentUploadTypeAirport : EDocumentUploadTypeSelectable {

    public override string Name {
      get {
        return "Airport ICAO/IATA";
      }
    }
    public override UploadType Type {
      get { return UploadType.Airport; }
    }

    public override string GetDataRowName(System.Data.DataRow row)
    {
      return row["Airport"].ToString();
    }

    public override bool SelectByTyping
    {
      get
      {
        return true;
      }
    }

    public override int UploadTypeId {
      get {
        return -5;
      }
    }
    protected override void SetKeyValue(IEDocumentUploadItem key, string[] value) {
      key.AirportIcao = value[0];
    }

    public override IEDocumentUploadItem GetRecipientFromString(string recipient) {
      return new EDocumentUploadItem() {
        AirportIcao = recipient.Replace('*', '%')
      };
    }

    public override string GetRecipientError(string recipient) {
      string[] tTags = recipient.Split(',');
      foreach (string tTag in tTags) {
        // Length is judged after trimming, so " ABC" counts as a three-letter IATA code, while
        // every other length goes to the ICAO check.
        if (tTag.Trim().Length == 3) { //IATA
          // A tag containing '*' skips verification, so "AB*" passes without a lookup. Other tags
          // are uppercased and trimmed before checking.
          if(!tTag.Contains("*") && !AirportIATACode.VerifyIATACode(tTag.ToUpper().Trim())) return string.Format("{0} is not a valid IATA code", tTag);
        } else { //ICAO
          if(!tTag.Contains("*") && !ICAOAirport.VerifyICAOAirportCode(tTag.ToUpper().Trim())) return string.Format("{0} is not a valid ICAO code", tTag);
        }
      }
      return "";
    }
  }
}
