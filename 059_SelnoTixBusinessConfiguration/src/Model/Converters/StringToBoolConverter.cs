/*
 * Turns a configuration string into a bool. Only a case-insensitive "true" gives true; null, empty
 * or any other text gives false.
 */
namespace SelnoTix.Business.Configuration.Model.Converters
{
    public class StringToBoolConverter
    {
        public static bool Convert(string value)
        {
            if (!string.IsNullOrEmpty(value))
            {
                if (value.ToUpper().Equals("TRUE"))
                {
                    return true;
                }
            }

            return false;
        }
    }
}
