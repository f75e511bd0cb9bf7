using System;

namespace SelnoTix.Domain.Airport.AirportInformation
{
    /// <summary>
    /// One contact entry of an airport's information: a header that groups entries, the contact's
    /// name, numbers, e-mail and remarks, and four free fields (Data1 holds the mobile number).
    /// </summary>
    public class clsAirportDetail : ICloneable
    {
        public clsAirportDetail()
        {
        }

        public clsAirportDetail(string headerText, string name, string telephone, string fax, string remarks, string email, string data1, string data2, string data3, string data4)
        {
            HeaderText = headerText;
            Name = name;
            Telephone = telephone;
            Fax = fax;
            Remarks = remarks;
            Email = email;
            Data1 = data1;
            Data2 = data2;
            Data3 = data3;
            Data4 = data4;
        }

        public string HeaderText { get; set; }
        public string Name { get; set; }
        public string Telephone { get; set; }
        public string Fax { get; set; }
        public string Email { get; set; }
        public string Remarks { get; set; }
        public string Data1 { get; set; }
        public string Data2 { get; set; }
        public string Data3 { get; set; }
        public string Data4 { get; set; }

        public object Clone()
        {
            return MemberwiseClone();
        }
    }
}
