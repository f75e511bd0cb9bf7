/*
 * Holds a user name and password pair as plain string properties, with no logic.
 */
namespace SelnoTix.Business.Configuration.Model
{
    public class RiskAssessmentSettings
    {
        public string User { get; set; }
        public string Password { get; set; }
    }
}
