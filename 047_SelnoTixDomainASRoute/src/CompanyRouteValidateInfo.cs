/*
 * Carries one validation error text for a company route, starting as an empty string rather than
 * null.
 */
namespace SelnoTix.Domain.ASRoute
{
    public class CompanyRouteValidateInfo
    {
        public string ValidateError;

        public CompanyRouteValidateInfo()
        {
            ValidateError = string.Empty;
        }
    }
}
