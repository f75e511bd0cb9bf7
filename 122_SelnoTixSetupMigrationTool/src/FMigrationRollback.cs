/*
 * Records actions that can be undone, in the order they ran, and replays them in reverse to undo a
 * migration. The class is XML-serializable. A run's log is saved by SerializeToXml and loaded
 * later by a separate rollback or cleanup run with DeserializeFromXml. Its public Actions,
 * BackupPath and Enabled properties carry the state between those runs. Each instance gets its own
 * backup folder under the temp folder. The folder is created the first time it is needed and
 * removed by DeleteBackup.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.IO;

namespace SelnoTix.Setup.MigrationTool
{
    public class FMigrationRollback
    {
        string m_backupPath;
        bool m_DirectoryCreated;
        List<FAction> m_actions = new List<FAction>();
        bool m_enabled = true;

        /// <summary>
        /// XmlSerializer needs this parameterless constructor. The backup path it generates is
        /// replaced when the saved XML contains BackupPath.
        /// </summary>
        public FMigrationRollback()
        {
            initialize();
        }

        public FMigrationRollback(bool enabled)
        {
            m_enabled = enabled;
            initialize();
        }

        private void initialize()
        {
            // A timestamp to the second plus a new GUID makes each instance's backup folder
            // distinct.
            m_backupPath = Path.GetTempPath() + "SelnoTix\\MigrationTool\\Backup " + DateTime.Now.ToString("yyyyMMdd.HHmmss") + "_" + Guid.NewGuid().ToString() + "\\";
        }

        public void AddAction(FAction action)
        {
            m_actions.Add(action);
        }

        public void RollBack()
        {
            // Actions are undone from last to first. The first failure stops the loop, so earlier
            // actions stay as they are.
            for(int actionIndex = m_actions.Count - 1; actionIndex > -1; actionIndex--)
            {
                FAction action = null;
                try
                {
                    action = m_actions[actionIndex];
                    action.RollBack();
                }
                catch (Exception ex)
                {
                    throw new Exception(string.Format("Error while rolling back '{0}': {1}", action.ToLogString(), ex.Message));
                }
            }
        }

        public void SerializeToXml (string fileName)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(FMigrationRollback));
            // StreamWriter overwrites an existing file with the same name.
            using (StreamWriter textWriter = new StreamWriter(fileName))
            {
                serializer.Serialize(textWriter, this);
            }
        }

        public static FMigrationRollback DeserializeFromXml(string fileName)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(FMigrationRollback));
            FileStream fileStream = null;
            try
            {
                fileStream = new FileStream(fileName, FileMode.Open);
                FMigrationRollback rollback = (FMigrationRollback)serializer.Deserialize(fileStream);
                fileStream.Close();
                return rollback;
            }
            catch (Exception ex)
            {
                if (fileStream != null)
                {
                    fileStream.Close();
                }
                throw new Exception(string.Format("Error while deserializing migrationlog file {0}:\n{1}", fileName, ex.Message));
            }
        }

        /// <summary>
        /// This returns the live list, so anything added to it changes the log. XmlSerializer also
        /// fills it through this getter when loading.
        /// </summary>
        public List<FAction> Actions
        {
            get
            {
                return m_actions;
            }
        }

        public string BackupPath
        {
            get
            {
                return m_backupPath;
            }
            set
            {
                m_backupPath = value;
            }
        }

        public bool Enabled
        {
            get
            {
                return m_enabled;
            }
            set
            {
                m_enabled = value;
            }
        }

        internal void DeleteBackup()
        {
            // The delete is recursive. Directory.Delete throws when the folder does not exist, for
            // example when no backup was ever created.
            Directory.Delete(m_backupPath, true);
        }

        /// <summary>
        /// The match needs the exact runtime type, so an action of a derived type does not match.
        /// </summary>
        internal bool Exists(Type type, string destinationName)
        {
            for (int actionIndex = 0; actionIndex < m_actions.Count; actionIndex++)
            {
                if (m_actions[actionIndex].GetType() == type && m_actions[actionIndex].DestinationName == destinationName)
                    return true;
            }
            return false;
        }

        internal void CreateBackupFolder()
        {
            // The flag is private and is not saved. A loaded log calls CreateDirectory again,
            // which does nothing when the folder exists.
            if (!m_DirectoryCreated)
            {
                Directory.CreateDirectory(m_backupPath);
                m_DirectoryCreated = true;
            }
        }
    }
}
