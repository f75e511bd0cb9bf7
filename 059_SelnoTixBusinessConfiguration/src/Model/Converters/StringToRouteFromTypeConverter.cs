/*
 * Maps a configuration string to a TypeOfUseRouteFromSettings value by comparing it, ignoring
 * case, with the enum member names.
 */
namespace SelnoTix.Business.Configuration.Model.Converters
{
    public class StringToRouteFromTypeConverter
    {
        public static TypeOfUseRouteFromSettings Convert(string value)
        {
            // Company is the fallback for null, empty or unmatched text, and also the result for
            // the text "Company" itself, since no branch tests for it.
            TypeOfUseRouteFromSettings typeOfUseRouteFromSettings = TypeOfUseRouteFromSettings.Company;
            if (!string.IsNullOrEmpty(value))
            {
                // The whole string must match, with no trimming, so " DynamicAndCompany" with a
                // leading space returns Company.
                if (value.ToUpper().Equals(TypeOfUseRouteFromSettings.DynamicAndCompany.ToString().ToUpper()))
                {
                    typeOfUseRouteFromSettings = TypeOfUseRouteFromSettings.DynamicAndCompany;
                }
                else
                {
                    if (value.ToUpper().Equals(TypeOfUseRouteFromSettings.DynamicIfNoCompany.ToString().ToUpper()))
                    {
                        typeOfUseRouteFromSettings = TypeOfUseRouteFromSettings.DynamicIfNoCompany;
                    }
                }
            }

            return typeOfUseRouteFromSettings;
        }
    }
}
