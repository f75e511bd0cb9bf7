/*
 * Serializable record of one uploaded document: its description, identifier, size, dates and the
 * key fields that say which flights, aircraft or airports it targets. The constructor sets every
 * key field to an empty string, so TypeKey and serialization do not meet null there; Description
 * and Guid have no default. TypeKey is not a data member, so it is not serialized and is computed
 * on each read.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces.DocumentUpload;
using System;
using System.Runtime.Serialization;

namespace ASDocumentUpload.Entity {
  [DataContract]
  public class EUploadedDocument : IEUploadedDocument {
    public EUploadedDocument() {
      FlightLogId = "";
      SpecialType = "";
      SchTimeDep = "";
      TailNumber = "";
      AcftType = "";
      AirportIcao = "";
    }

    [DataMember]
    public UploadType Type { get; set; }
    [DataMember]
    public string Description { get; set; }

    [DataMember] 
    public string Guid { get; set; }

    [DataMember] 
    public string FlightLogId { get; set; }

    [DataMember] 
    public string SpecialType { get; set; }

    [DataMember] 
    public string SchTimeDep { get; set; }

    [DataMember] 
    public string TailNumber { get; set; }

    [DataMember] 
    public string AcftType { get; set; }

    [DataMember]
    public string AirportIcao { get; set; }

    [DataMember]
    public DateTime ExpiresAt { get; set; }

    [DataMember] 
    public DateTime CreatedAt { get; set; }

    [DataMember]
    public int Size { get; set; }

    public string TypeKey {
      get {
        // Only the field matching Type is used. For example, SpecificFlight with FlightLogId "123"
        // and SchTimeDep "0800" gives "123 0800".
        switch (Type) {
          case UploadType.SpecificFlight:
            return $"{FlightLogId} {SchTimeDep}";
          case UploadType.AllFlights:
            return "";
          case UploadType.FlightNumber:
            return FlightLogId;
          case UploadType.Tailnumber:
            return TailNumber;
          case UploadType.AircraftType:
            return AcftType;
          case UploadType.Airport:
            // Reverses the '*' to '%' substitution made when an airport recipient is parsed.
            return AirportIcao.Replace('%', '*');
          case UploadType.Company:
            return "";
          default:
            // AllFlights, Company and any other value have no key and show as an empty string.
            return "";
        }
      }
    }
  }
}
