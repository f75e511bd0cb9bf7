/*
 * Author of the flight plan and contact details: author type, name, phone, fax, telex, email and
 * dispatch office.
 */
namespace SelnoTix.Domain.BelvaTo
{
    public struct FlightPlanHeaderAuthorInformationData
    {
        public string AuthorType;
        public string AuthorName;
        public string PhoneNumber;
        public string FaxNumber;
        public string TelexAddress;
        public string EmailAddress;
        public string DispatchOffice;
    }
}
