/*
 * Keeps named layouts in a dictionary and chooses which one to show: the most recently activated
 * layout wins, or else the layout named by FallbackLayoutName, which SetFallbackLayoutByScreenSize
 * derives from the rendered size. That method has to run before GetActiveLayoutOrDefault for the
 * fallback to match anything. Read-only layouts can be reactivated but not replaced or removed,
 * and removal is refused when fewer than two layouts remain.
 */
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.FlightPlanning.Layout.DataModel
{
    class LayoutCollection : ILayoutCollection
    {
        #region Instance Variables
        /// <summary>
        /// Keys use the dictionary's default case-sensitive comparer, whereas the fallback lookup
        /// compares upper-cased names.
        /// </summary>
        IDictionary<string, ILayout> _dictionary;
        #endregion

        #region External constants/variables
        internal string FallbackLayoutName;
        #endregion

        #region Constructors
        public LayoutCollection()
        {
            _dictionary = new Dictionary<string, ILayout>();
        }
        #endregion

        #region ILayoutCollection Members
        public int LayoutCount
        {
            get { return _dictionary.Count; }
        }

        public void SetFallbackLayoutByScreenSize(double renderedWidth, double renderedHeight)
        {
            // Either dimension below its limit is enough: 1280×1024 gives "BIG SCREEN" and
            // 1280×700 gives "SMALL SCREEN". The value is stored upper-cased to compare with
            // upper-cased keys.
            FallbackLayoutName = renderedWidth < 1000d || renderedHeight < 720d ? "Small Screen".ToUpperInvariant() : "Big Screen".ToUpperInvariant();
        }
        public ILayout GetActiveLayoutOrDefault()
        {
            // Layouts whose LatestActivation year is at or below the threshold in the filter count
            // as never activated, and among the rest the latest timestamp wins.
            var latestActiveLayout = GetAllLayouts().Where(x => x.LatestActivation.Year > 2000).OrderByDescending(x => x.LatestActivation).FirstOrDefault();
            if (latestActiveLayout != null) return latestActiveLayout;

            // Else fallback layout by screen size:          
            foreach (KeyValuePair<string, ILayout> kvp in _dictionary)
            {
                // Keys are upper-cased invariantly, so "small screen" matches too; the method
                // returns null when no key matches or the fallback name was never set.
                if (kvp.Key.ToUpperInvariant() == FallbackLayoutName) return kvp.Value;
            }
            return null;
        }

        /// <summary>
        /// layout.Name is used as the key, so it must not be null. For a read-only entry only the
        /// activation time is copied and the passed object is dropped, and the method returns true
        /// in every case.
        /// </summary>
        public bool AddOrUpdateLayout(ILayout layout)
        {
            if (_dictionary.ContainsKey(layout.Name))
            {
                //Update
                if (_dictionary[layout.Name].IsReadOnly)  //Layouts delivered together with the system may not be overwritten by users.
                {
                    _dictionary[layout.Name].LatestActivation = layout.LatestActivation;
                }
                else
                {
                    _dictionary[layout.Name] = layout;
                }
            }
            else
            {
                //Add
                _dictionary.Add(layout.Name, layout);
            }
            return true;
        }

        public bool RemoveLayout(string layoutName)
        {
            if (_dictionary.Count < 2) //Must always contain one layout.
            {
                return false;
            }
            if (_dictionary.ContainsKey(layoutName))
            {
                if (_dictionary[layoutName].IsReadOnly) //Layouts delivered together with the system may not be deleted.
                {
                    return false;
                }
                _dictionary.Remove(layoutName);
                return true;
            }
            else
            {
                return false;
            }
        }

        public ILayout[] GetAllLayouts()
        {
            ILayout[] layouts = new ILayout[_dictionary.Count];
            _dictionary.Values.CopyTo(layouts, 0);
            return layouts;
        }

        public ILayout GetLayoutByName(string layoutName)
        {
            if (_dictionary.ContainsKey(layoutName))
            {
                return _dictionary[layoutName];
            }
            return null;
        }
        #endregion
    }
}
