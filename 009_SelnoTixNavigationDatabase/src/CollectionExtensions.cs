using System.Collections.ObjectModel;

namespace SelnoTix.NavigationDatabase
{
    public static class CollectionExtensions
    {
        /// <summary>
        /// Removes the items one by one from the end, so that a bound view sees each removal.
        /// </summary>
        public static void RemoveAll<T>(this Collection<T> collection)
        {
            for (int i = collection.Count - 1; i >= 0; i--)
                collection.RemoveAt(i);
        }
    }
}
