/*
 * Describes a stored upload as settable fields: its UploadType scope, a description, a Guid held
 * as a string, flight, tail, aircraft type and airport keys, creation and expiry times and an
 * integer size.
 */
using System;
using System.Runtime.Serialization;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.DocumentUpload
{
    public interface IEUploadedDocument
    {
        UploadType Type { get; set; }
        string Description { get; set; }
        string Guid { get; set; }
        string FlightLogId { get; set; }
        string SpecialType { get; set; }
        string SchTimeDep { get; set; }
        string TailNumber { get; set; }
        string AcftType { get; set; }
        string AirportIcao { get; set; }
        DateTime ExpiresAt { get; set; }
        DateTime CreatedAt { get; set; }
        int Size { get; set; }
    }

    /// <summary>
    /// The members take sequential values from SpecificFlight = 0 to Unknown = 7. Every member
    /// carries EnumMember, so each serializes by its name under the data contract.
    /// </summary>
    [DataContract]
    [Flags]
    public enum UploadType
    {
        [EnumMember] SpecificFlight,

        [EnumMember] AllFlights,

        [EnumMember] FlightNumber,

        [EnumMember] Tailnumber,

        [EnumMember] AircraftType,

        [EnumMember] Airport,

        [EnumMember] Company,

        [EnumMember] Unknown
    }
}
