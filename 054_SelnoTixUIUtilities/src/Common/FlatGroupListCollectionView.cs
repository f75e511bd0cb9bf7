using System.Collections;
using System.Windows;
using System.Windows.Data;

namespace SelnoTix.UIUtilities.Common
{
    /// <summary>
    /// The collection view of the airport picker's list: its items in one list, grouped by the
    /// view's group descriptions (priority airports first). IsHeader marks an element as a group
    /// header, so styles can tell headers from items.
    /// </summary>
    public class FlatGroupListCollectionView : ListCollectionView
    {
        public static readonly DependencyProperty IsHeaderProperty =
            DependencyProperty.RegisterAttached("IsHeader", typeof(bool), typeof(FlatGroupListCollectionView), new PropertyMetadata(false));

        public FlatGroupListCollectionView(IList list) : base(list)
        {
        }

        public static bool GetIsHeader(DependencyObject element)
        {
            return (bool)element.GetValue(IsHeaderProperty);
        }

        public static void SetIsHeader(DependencyObject element, bool value)
        {
            element.SetValue(IsHeaderProperty, value);
        }
    }
}
