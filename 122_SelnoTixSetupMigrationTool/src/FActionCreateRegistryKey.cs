namespace SelnoTix.Setup.MigrationTool
{
    using SelnoTix.Foundation.ConfigurationsFoundation;
    using SelnoTix.Foundation.ConfigurationsFoundation.Exceptions;
    using Microsoft.Win32;
    using System.Xml.Serialization;

    /// <summary>
    /// class representing create registry key
    /// </summary>
    public class FActionCreateRegistryKey : FActionRegistry
    {
        /// <summary>
        /// Creates a registrykey
        /// </summary>
        /// <param name="root">an enum representing the registryroot</param>
        /// <param name="migrationBackupPath">the backup path</param>
        /// <param name="destinationPath">the destination</param>
        public FActionCreateRegistryKey(RegistryRoot root, string migrationBackupPath, string destinationPath)
            : base(root, migrationBackupPath, destinationPath)
        {
        }

        #region IFAction-Members

        /// <summary>
        /// Stub
        /// </summary>
        public FActionCreateRegistryKey()
        {
            //stub
        }

        /// <summary>
        /// Executes the action code
        /// </summary>
        /// <param name="parent">the migrationhandler</param>
        protected override void ExecuteActionCode(FMigrationHandler parent)
        {
            // The key is opened with forceMissingPath set, which creates it along with any missing
            // parents.
            GetKeySettings(true, true);
        }

        /// <summary>
        /// Makes a rollback to before the action was completed
        /// </summary>
        public override void RollBack()
        {
            try
            {
                FRegistrySettings setts = null;
                // Only HKCU and HKLM are handled; any other root leaves setts null and the call
                // below throws.
                switch (m_root)
                {
                    case RegistryRoot.HKCU:
                        {
                            setts = new FCurrentUserRegistrySettings(DestinationName, false, true);
                            break;
                        }
                    case RegistryRoot.HKLM:
                        {
                            setts = new FLocalMachineRegistrySettings(DestinationName, false, true, RegistryView.Default);
                            break;
                        }
                }
                // A key that is already gone raises SolroTecException, which is
                // swallowed so that rollback keeps going.
                setts.DeleteSettings();
            }
            catch (SolroTecException)
            {
            }
        }

        /// <summary>
        /// Gives information about the action.
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            return string.Format("RegistryKey '{0}' created", this.DestinationName);
        }
        #endregion
    }
}
