/*
 * Maps a configuration string to a TypeOfUploadFilterSettings value by comparing it, ignoring
 * case, with the names Exclude and Include.
 */
namespace SelnoTix.Business.Configuration.Model.Converters
{
    public class StringToUploadFilterTypeConverter
    {
        public static TypeOfUploadFilterSettings Convert(string value)
        {
            // None is returned for null, empty or unmatched text, and also for the text "None".
            TypeOfUploadFilterSettings typeOfUploadFilterSetting = TypeOfUploadFilterSettings.None;
            if (!string.IsNullOrEmpty(value))
            {
                if (value.ToUpper().Equals(TypeOfUploadFilterSettings.Exclude.ToString().ToUpper()))
                {
                    typeOfUploadFilterSetting = TypeOfUploadFilterSettings.Exclude;
                }
                else
                {
                    if (value.ToUpper().Equals(TypeOfUploadFilterSettings.Include.ToString().ToUpper()))
                    {
                        typeOfUploadFilterSetting = TypeOfUploadFilterSettings.Include;
                    }
                }
            }

            return typeOfUploadFilterSetting;
        }
    }
}
