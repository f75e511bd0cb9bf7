/*
 * Plain holder for a flight agenda user name and password.
 */
namespace SelnoTix.Business.Configuration.Model
{
    public class FlightAgendaSettings
    {
        public string User { get; set; } 
        public string Password{ get; set; }
    }
}
