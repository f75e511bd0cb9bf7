/*
 * Maps a configuration string to a TypeOfRouteUploadSettings value by comparing it, ignoring case,
 * with the enum member names.
 */
namespace SelnoTix.Business.Configuration.Model.Converters
{
    public class StringToRouteUploadTypeConverter
    {
        public static TypeOfRouteUploadSettings Convert(string value)
        {
            // NonValidRoute is the fallback for null, empty or unmatched text.
            TypeOfRouteUploadSettings typeOfRouteUploadSettings = TypeOfRouteUploadSettings.NonValidRoute;
            if (!string.IsNullOrEmpty(value))
            {
                if (value.ToUpper().Equals(TypeOfRouteUploadSettings.ValidRoute.ToString().ToUpper()))
                {
                    typeOfRouteUploadSettings = TypeOfRouteUploadSettings.ValidRoute;
                }
                else
                {
                    // Equality is used rather than Contains, so "FirstValidRoute" is not taken for
                    // ValidRoute even though it ends with it.
                    if (value.ToUpper().Equals(TypeOfRouteUploadSettings.FirstValidRoute.ToString().ToUpper()))
                    {
                        typeOfRouteUploadSettings = TypeOfRouteUploadSettings.FirstValidRoute;
                    }
                }
            }

            return typeOfRouteUploadSettings;
        }
    }
}
