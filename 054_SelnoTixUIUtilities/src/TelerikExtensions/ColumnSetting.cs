/*
 * Holds the layout state of one grid column: a unique name, width, display position and
 * visibility. These are added to the property name inherited from PropertySetting. Each value is
 * nullable, so an unset value can be told apart from zero or false until SaveXML writes it.
 */
namespace SelnoTix.UIUtilities.TelerikExtensions
{
    public class ColumnSetting : PropertySetting
    {
        private string _UniqueName;
        private double? _Width;
        private int? _DisplayIndex;
        
        private bool? _IsVisible;
        
        public string UniqueName
        {
            get
            {
                return _UniqueName;
            }
            set
            {
                _UniqueName = value;
            }
        }

        /// <summary>
        /// The width is stored as given, with no range check, so null, zero and negative values are
        /// all kept.
        /// </summary>
        public double? Width
        {
            get
            {
                return _Width;
            }
            set
            {
                _Width = value;
            }
        }

        public bool? IsVisible
        {
            get
            {
                return _IsVisible;
            }

            set
            {
                _IsVisible = value;
            }
        }

        public int? DisplayIndex
        {
            get
            {
                return _DisplayIndex;
            }

            set
            {
                _DisplayIndex = value;
            }
        }
    }
}
