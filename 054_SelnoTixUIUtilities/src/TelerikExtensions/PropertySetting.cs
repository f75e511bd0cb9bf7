/*
 * The base for column, filter and group settings, carrying the name of the property each one
 * refers to.
 */
namespace SelnoTix.UIUtilities.TelerikExtensions
{
    public class PropertySetting
    {
        private string _PropertyName;
        
        public string PropertyName
        {
            get
            {
                return _PropertyName;
            }
            set
            {
                _PropertyName = value;
            }
        }
    }
}
