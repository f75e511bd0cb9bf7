using System.Collections;
using System.Windows;
using System.Windows.Data;

namespace SelnoTix.UIUtilities.Common
{
    /// <summary>
    /// A list view of items grouped by its group descriptions, whose group header rows are marked with the attached
    /// IsHeader property, so that a list box can style them apart from the items.
    /// </summary>
    public class FlatGroupListCollectionView : ListCollectionView
    {
        public static readonly DependencyProperty IsHeaderProperty =
            DependencyProperty.RegisterAttached("IsHeader", typeof(bool), typeof(FlatGroupListCollectionView), new PropertyMetadata(false));

        public FlatGroupListCollectionView(IList list) : base(list)
        {
        }

        public static bool GetIsHeader(DependencyObject element) => (bool)element.GetValue(IsHeaderProperty);

        public static void SetIsHeader(DependencyObject element, bool value) => element.SetValue(IsHeaderProperty, value);
    }
}
