/*
 * Holds an optional row height for saved grid settings; null means no height was stored.
 */
namespace SelnoTix.UIUtilities.TelerikExtensions
{
    public class RowSetting : PropertySetting
    {
        private double? _Height;

        public double? Height
        {
            get
            {
                return _Height;
            }
            set
            {
                _Height = value;
            }
        }
    }
}
