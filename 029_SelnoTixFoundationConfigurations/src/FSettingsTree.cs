using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace SelnoTix.Foundation.ConfigurationsFoundation
{
    /// <summary>
    /// A group of settings: a registry key or an XML element holding groups and values. Making an
    /// item with a parent does not add it to the parent; AddItem does. Names match without regard
    /// to case, as registry names do.
    /// </summary>
    public class FSettingsTree : FSettingsItem
    {
        private readonly List<FSettingsItem> m_Items = new List<FSettingsItem>();

        public FSettingsTree(string name, FSettingsTree parent)
            : this(name, parent, null)
        {
        }

        public FSettingsTree(string name, FSettingsTree parent, FSettings source)
            : base(name, parent, source)
        {
        }

        public override ItemType Type
        {
            get { return ItemType.Tree; }
        }

        public List<FSettingsItem> Items
        {
            get { return m_Items; }
        }

        public void AddItem(FSettingsItem item)
        {
            m_Items.Add(item);
        }

        /// <summary>
        /// The first group with this name among the items, then (when recursive) below them, depth
        /// first; null when there is none.
        /// </summary>
        public FSettingsTree FindNode(string name, bool recursive = true)
        {
            return Find<FSettingsTree>(name, recursive);
        }

        /// <summary>
        /// The first value with this name among the items, then (when recursive) below them.
        /// </summary>
        public FSettingsLeaf FindData(string name, bool recursive = false)
        {
            return Find<FSettingsLeaf>(name, recursive);
        }

        /// <summary>
        /// The text of this group's own value with that name, or defaultValue when it has none.
        /// </summary>
        public string GetValue(string name, string defaultValue)
        {
            FSettingsLeaf leaf = FindData(name);
            return leaf == null || leaf.Value == null ? defaultValue : leaf.GetStringValue();
        }

        public T GetValue<T>(string name, T defaultValue)
        {
            FSettingsLeaf leaf = FindData(name);
            if (leaf == null || leaf.Value == null)
                return defaultValue;
            if (leaf.Value is T)
                return (T)leaf.Value;
            return (T)Convert.ChangeType(leaf.Value, typeof(T), CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Removes this group's key, with all below it, from the registry. The in-memory tree is
        /// left as it is, so a caller may delete while it walks its parent's items.
        /// </summary>
        public void Delete()
        {
            RegistrySource.DeleteTree(this);
        }

        /// <summary>
        /// Lets go of everything below this group.
        /// </summary>
        public void Clean()
        {
            foreach (FSettingsTree tree in m_Items.OfType<FSettingsTree>())
                tree.Clean();
            m_Items.Clear();
        }

        private T Find<T>(string name, bool recursive) where T : FSettingsItem
        {
            T found = m_Items.OfType<T>().FirstOrDefault(i => string.Equals(i.Name, name, StringComparison.OrdinalIgnoreCase));
            if (found != null || !recursive)
                return found;
            foreach (FSettingsTree tree in m_Items.OfType<FSettingsTree>())
            {
                found = tree.Find<T>(name, true);
                if (found != null)
                    return found;
            }
            return null;
        }
    }
}
