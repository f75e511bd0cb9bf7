namespace SelnoTix.Setup.MigrationTool
{
    using SelnoTix.Foundation.ConfigurationsFoundation;
    using System.Xml.Serialization;

    /// <summary>
    /// class representing create registry value
    /// </summary>
    public class FActionCreateRegistryValue : FActionRegistry
    {
        private string m_name;

        private string m_value;

        /// <summary>
        /// Initializes a new object of type <seealso cref="FActionCreateRegistryValue"/>
        /// </summary>
        /// <param name="root">an enum representing the registryroot</param>
        /// <param name="key"> </param>
        /// <param name="name"></param>
        /// <param name="value"></param>
        /// <param name="migrationBackupPath">the backup path</param>
        public FActionCreateRegistryValue(RegistryRoot root, string key, string name, string value, string migrationBackupPath)
            : base(root, migrationBackupPath, key)
        {
            m_name = name;
            m_value = value;
        }

        #region IFAction-Members

        /// <summary>
        /// Stub
        /// </summary>
        public FActionCreateRegistryValue()
        {
            //stub
        }

        /// <summary>
        /// Executes the action code
        /// </summary>
        /// <param name="parent">the migrationhandler</param>
        protected override void ExecuteActionCode(FMigrationHandler parent)
        {
            // Parent keys must exist before the non-forcing open below, and an existing key is
            // backed up once for rollback.
            CreateNeededKeys(parent);

            FRegistrySettings setts = GetKeySettings(false, true);
            // The leaf is attached to the current tree of the key; writing an existing name
            // replaces its value.
            FSettingsLeaf item = new FSettingsLeaf(m_name, m_value, setts.GetAllSettings());

            setts.WriteSettings(item);
        }

        /// <summary>
        /// Gives information about the action
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            return string.Format("RegistryValue '{0}={1}' created at key '{2}'", m_name, m_value, DestinationName);
        }

        #endregion
    }
}
