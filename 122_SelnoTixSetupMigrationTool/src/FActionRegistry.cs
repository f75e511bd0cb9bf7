namespace SelnoTix.Setup.MigrationTool
{
    using SelnoTix.Foundation.ConfigurationsFoundation;
    using System;
    using System.Xml.Serialization;

    /// <summary>
    /// class representing all registry actions
    /// </summary>
    public abstract class FActionRegistry : FAction
    {
        /// <summary>
        /// The registry roots
        /// </summary>
        public enum RegistryRoot
        {
            /// <summary>
            /// HKCU registry
            /// </summary>
            HKCU,
            /// <summary>
            /// HKLM registry
            /// </summary>
            HKLM
        }

        /// <summary>
        /// Root is public with a setter so that XmlSerializer can restore it.
        /// </summary>
        protected RegistryRoot m_root;

        public RegistryRoot Root
        {
            get { return m_root; }
            set { m_root = value; }
        }

        /// <summary>
        /// Does all the registry job
        /// </summary>
        /// <param name="root">an enum representing the registryroot</param>
        /// <param name="migrationBackupPath">the backup path</param>
        /// <param name="destinationPath">the destination</param>
        public FActionRegistry(RegistryRoot root, string migrationBackupPath, string destinationPath)
            : base(migrationBackupPath, destinationPath)
        {
            m_root = root;
        }

        /// <summary>
        /// Stub
        /// </summary>
        public FActionRegistry()
        {
            //stub
        }

        #region IFAction

        /// <summary>
        /// By default registry actions are not undone; restoring is done by the separate
        /// FActionRegistryKeyBackup entries in the rollback log.
        /// </summary>
        public override void RollBack()
        {
        }

        /// <summary>
        /// Gets the registry settings at a destinationname
        /// </summary>
        /// <param name="forceMissingPath">determines if missing keys should be forced</param>
        /// <param name="writeable">determines if a key is writeable</param>
        /// <returns>the settings at the destinationname</returns>
        public FRegistrySettings GetKeySettings(bool forceMissingPath, bool writeable)
        {
            return GetKeySettings(m_root, DestinationName, forceMissingPath, writeable);
        }

        /// <summary>
        /// Gets a root enum from a string
        /// </summary>
        /// <param name="root">the string to convert</param>
        /// <returns>a enum parsed from root</returns>
        public static RegistryRoot RootStringToEnum(string root)
        {
            if (!string.IsNullOrEmpty(root))
            {
                try
                {
                    // Parsing is case-insensitive because of ToUpper; only "HKCU" and "HKLM" are
                    // accepted.
                    return (RegistryRoot)Enum.Parse(typeof(RegistryRoot), root.ToUpper());
                }
                catch (Exception)
                {
                    throw new Exception(string.Format("Registry root '{0}' is not valid.", root));
                }
            }
            else
            {
                // A null or empty root falls back to HKCU.
                return RegistryRoot.HKCU;
            }
        }

        /// <summary>
        /// Gets the registrysettings at a spesifica key
        /// </summary>
        /// <param name="root">an enum representing the registryroot</param>
        /// <param name="key">the key</param>
        /// <param name="forceMissingPath">determines if missing keys should be forced</param>
        /// <param name="writeable">determines if a key is writeable</param>
        /// <returns>the settings at key</returns>
        public static FRegistrySettings GetKeySettings(RegistryRoot root, string key, bool forceMissingPath, bool writeable)
        {
            switch (root)
            {
                case RegistryRoot.HKCU:
                    {
                        return new FCurrentUserRegistrySettings(key, forceMissingPath, writeable);
                    }

                case RegistryRoot.HKLM:
                    {
                        return new FLocalMachineRegistrySettings(key, forceMissingPath, writeable, Microsoft.Win32.RegistryView.Default);
                    }
            }
            // Unknown roots give null, so callers that chain calls get a NullReferenceException.
            return null;
        }

        /// <summary>
        /// Gets a value in the registry
        /// </summary>
        /// <param name="root">an enum representing the registryroot /// </param>
        /// <param name="key">the key</param>
        /// <param name="defaultValue">the value to return if the key is missing</param>
        /// <param name="value"></param>
        /// <returns>the value at the specified key</returns>
        public static string GetValue(string root, string key, string value, string defaultValue)
        {   RegistryRoot rootEnum = RootStringToEnum(root);

            try
            {
                // Any failure, including a missing key, gives defaultValue.
                return GetKeySettings(rootEnum, key, false, false).GetAllSettings().GetValue(value, defaultValue);
            }
            catch (Exception)
            {
                return defaultValue;
            }
        }

        /// <summary>
        /// Gets the backupname
        /// </summary>
        /// <param name="guid">the migration guid</param>
        /// <returns>the backup name</returns>
        public override string GetBackupName(System.Guid guid)
        {
            // Registry backups are .reg files, named from BackupPath and the guid with no
            // separator in between.
            return this.BackupPath + guid.ToString() + ".reg";
        }
        #endregion

        #region helpers

        /// <summary>
        /// Creates keys that are neccessary for a key to be created
        /// </summary>
        /// <param name="parent">the migrationhandler</param>
        protected void CreateNeededKeys(FMigrationHandler parent)
        {
            // The key is built up one segment at a time. Example: A\B\C checks A, then A\B, then
            // A\B\C, and creates each one that is missing.
            string[] keys = DestinationName.Split(Convert.ToChar(@"\"));
            string key = "";

            //loop through the different registry keys
            for (int i = 0; i < keys.Length; i++)
            {
                //create the key
                if (i > 0)
                {
                    key += @"\";
                }
                key += keys[i];

                try
                {
                    // A read-only open of an existing key succeeds; a missing key throws and goes
                    // to the catch below, which creates it.
                    GetKeySettings(m_root, key, false, false);

                    //if last key, do a backup
                    if (i == keys.Length - 1)
                    {
                        //logging the key if rollback is enabled
                        if (parent.RollbackLog.Enabled && !parent.RollbackLog.Exists(typeof(FActionCreateRegistryKey), DestinationName) && !parent.RollbackLog.Exists(typeof(FActionRegistryKeyBackup), DestinationName))
                        {
                            FActionRegistryKeyBackup createRegistryKey = new FActionRegistryKeyBackup(m_root, DestinationName, this.BackupPath);
                            createRegistryKey.Execute(parent, false);

                            parent.Log.AddCompleted(createRegistryKey.ToLogString());
                            parent.RollbackLog.AddAction(createRegistryKey);
                        }
                    }
                }
                catch (Foundation.ConfigurationsFoundation.Exceptions.SolroTecException)
                {
                    // A created key is logged so that rollback can delete it; this happens even
                    // when only an intermediate key was missing.
                    FAction createRegistryKey = new FActionCreateRegistryKey(m_root, this.BackupPath, key);
                    createRegistryKey.Execute(parent, false);

                    parent.Log.AddCompleted(createRegistryKey.ToLogString());

                    if (parent.RollbackLog.Enabled)
                    {
                        parent.RollbackLog.AddAction(createRegistryKey);
                    }
                }
            }
        }

        /// <summary>
        /// Gets the settings of the first existant path
        /// </summary>
        /// <param name="root">an enum representing the registryroot</param>
        /// <param name="key">the key</param>
        /// <returns>the settings</returns>
        public static FRegistrySettings GetExistentPath(RegistryRoot root, string key)
        {
            // One trailing backslash is removed so that trimming below works on whole segments.
            if (key.LastIndexOf(@"\") == key.Length - 1)
            {
                key = key.Substring(0, key.Length - 1);
            }

            FRegistrySettings ret;
            while (true)
            {
                try
                {
                    ret = GetKeySettings(root, key, false, false);
                }
                catch (Exception)
                {
                    int i = key.LastIndexOf(@"\");
                    // The first segment, at index 0, is never tried alone; the loop stops with
                    // null instead.
                    if (i > 0)
                    {
                        key = key.Substring(0, i);
                    }
                    else
                    {
                        ret = null;
                        break;
                    }
                    continue;
                }
                break;
            }
            return ret;
        }
        #endregion
    }
}
