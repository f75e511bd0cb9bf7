using SelnoTix.Foundation.ConfigurationsFoundation.Exceptions;

namespace SelnoTix.Foundation.ConfigurationsFoundation
{
    /// <summary>
    /// One node of a settings tree: a group (FSettingsTree, a registry key or an XML element) or a
    /// value (FSettingsLeaf). An item knows its parent and the store (Source) it came from; an item
    /// made without a source takes its parent's.
    /// </summary>
    public abstract class FSettingsItem
    {
        public enum ItemType
        {
            Tree,
            Leaf
        }

        protected FSettingsItem(string name, FSettingsTree parent, FSettings source)
        {
            Name = name;
            Parent = parent;
            Source = source ?? parent?.Source;
        }

        public string Name { get; }

        public FSettingsTree Parent { get; }

        public FSettings Source { get; }

        public abstract ItemType Type { get; }

        /// <summary>
        /// The names from the top of the tree down to this item, joined with '\'. The top of a
        /// registry tree is named after its whole key, e.g. HKEY_CURRENT_USER\Software\SELNOTIX.
        /// </summary>
        public string FullName
        {
            get { return Parent == null ? Name : Parent.FullName + "\\" + Name; }
        }

        /// <summary>
        /// Writes this item to the registry store it belongs to: a leaf as a value of its parent's
        /// key, a group as a key with everything below it.
        /// </summary>
        public void PersistValue()
        {
            RegistrySource.WriteSettings(this);
        }

        internal FRegistrySettings RegistrySource
        {
            get
            {
                var registry = Source as FRegistrySettings;
                if (registry == null)
                    throw new SolroTecException(string.Format("Settings item '{0}' is not kept in the registry.", FullName));
                return registry;
            }
        }
    }
}
