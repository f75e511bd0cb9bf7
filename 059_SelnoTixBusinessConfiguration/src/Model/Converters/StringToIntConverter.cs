/*
 * Parses a configuration string as an int. Null, empty or unparseable text gives 0, because
 * TryParse writes 0 to its out value when it fails.
 */
namespace SelnoTix.Business.Configuration.Model.Converters
{
    public class StringToIntConverter
    {
        public static int Convert(string value)
        {
            int intValue = 0;
            if (!string.IsNullOrEmpty(value))
            {
                if (int.TryParse(value, out intValue))
                {
                }
            }
            return intValue;
        }
    }
}
