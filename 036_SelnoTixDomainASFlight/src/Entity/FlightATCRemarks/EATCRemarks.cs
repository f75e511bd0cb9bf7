/*
 * Holds one ATC remark rule: flight number, route airports, weekdays, a time window, FIR lists, a
 * flight type and two free text fields. Equality and the identifier each use only a subset of
 * these fields.
 */
using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASFlight.Entity.FlightATCRemarks
{
    public class EATCRemarks : IEATCRemarks, IEquatable<EATCRemarks>, Identifiable<string>
    {
        private string m_ATCRemark;
        private string m_TypeOfFlight;
        public string FltNumber { get; set; }
        public string DepartureAirportIdentifier { get; set; }
        public string DestinationAirportIdentifier { get; set; }
        public List<DayOfWeek> Weekdays { get; set; }
        public DateTime? FromTime { get; set; }
        public DateTime? ToTime { get; set; }
        public List<IEAirspace> ToFIR { get; set; }
        public List<IEAirspace> OverFIR { get; set; }
        public string ATCRemark
        {
            // Upper-cased on each read while the stored value keeps its case; reading before a
            // value is set throws NullReferenceException.
            get { return m_ATCRemark.ToUpperInvariant(); }
            set { m_ATCRemark = value; }
        }
        public string TypeOfFlight
        {
            get { return m_TypeOfFlight.ToUpperInvariant(); }
            set { m_TypeOfFlight = value; }
        }
        public string NotInUse { get; set; }
        public string Only { get; set; }

        public bool Equals(EATCRemarks other)
        {
            // Compares flight number, FromTime, both airports and the upper-cased remark, so
            // remarks that differ only in case are equal; weekdays, ToTime, FIRs and flight type
            // are ignored.
            if (FltNumber.Equals(other.FltNumber) &&
                FromTime.Equals(other.FromTime) &&
                DepartureAirportIdentifier.Equals(other.DepartureAirportIdentifier) &&
                DestinationAirportIdentifier.Equals(other.DestinationAirportIdentifier) &&
                ATCRemark.Equals(other.ATCRemark))
            {
                return true;
            }

            return false;

        }

        public string GetIdentifier()
        {
            // For FltNumber "123" and remark "rvsm" this gives "123:RVSM".
            return FltNumber + ":" + ATCRemark;
        }
    }
}
