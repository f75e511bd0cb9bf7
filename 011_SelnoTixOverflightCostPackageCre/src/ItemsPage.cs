/*
 * Carries one page of a listing: its items together with the overall total, page number and page
 * size, all fixed at construction.
 */
using System.Collections.Generic;

namespace SelnoTix.OverflightCost.PackageCreation.DataSet.Core
{
    public class ItemsPage<T>
    {
        public ItemsPage(int total, int page, int pageSize, IReadOnlyList<T> items)
        {
            Total = total;
            Page = page;
            PageSize = pageSize;
            Items = items;
        }

        public int Total { get; private set; }

        public int Page { get; private set; }

        public int PageSize { get; private set; }

        public IReadOnlyList<T> Items { get; private set; }

        /// <summary>
        /// Each access to Empty builds a new page with zero values and an empty list.
        /// </summary>
        public static ItemsPage<T> Empty => new ItemsPage<T>(0, 0, 0, new List<T>(0));
    }
}
