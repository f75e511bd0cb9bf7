/*
 * Holds the ICAO_ID that Config uses to pick each account's folders.
 */
namespace SelnoTix.Business.Configuration
{
    public class Account
    {
        public Account(string icao_Id)
        {
            ICAO_ID = icao_Id;
        }
        public string ICAO_ID { get;}
    }
}
