using System;
using ASConfiguration;
using System.Xml;
using System.Collections.Generic;
using SelnoTix.Domain.Configurations.Entity.Settings;
using SelnoTix.Domain.ASInterfaces.SettingsInterfaces;
using SelnoTix.Utility.ASIoUtility;
using System.IO;
using System.Xml.Serialization;



namespace SelnoTix.Domain.Configurations.Adapters { 
    /// <summary>
    /// Adapts group download settings from file to other objects.
    /// </summary>
    public class MGroupDownloadSettingsAdapter {
        XmlDocument m_document;

        /// <summary>
        /// Loads the Group Download Settings file from filesystem and returns it as an object.
        /// </summary>
        /// <returns></returns>
        public EGroupDownloadSettings LoadGroupDownloadSettings() {
            // The file sits in a "Group Download" folder under the program data directory, so
            // every load and save uses the same path.
            FileInfo file = GetGroupDownloadSettingsFile();
            
            if (!file.Exists) {
                throw new System.IO.FileNotFoundException($"Group Download Settings file '{file.FullName}' is not found.");
            }
            // Any parse error is rethrown as a plain Exception that keeps only the message and
            // file name, so the original exception type and stack trace are lost.
            try {
                m_document = new XmlDocument();
                m_document.Load(file.FullName);
            }
            catch (System.Exception ex) {
                throw new Exception($"Group Download Settings file '{file.FullName}' has wrong format and could not be loaded. Error: {ex.Message}");
            }

            // Load the options
            int timerIntervalMinutes = 5;
            // Starts at 5, but this is always overwritten: a missing or empty node gives 0, not 5,
            // so callers must treat 0 as "use the default interval".
            try {
                // Interpret an empty node as 0 (use default time interval value).
                timerIntervalMinutes = (int)GetIntegerValueFromXML(m_document.DocumentElement, "TimerIntervalMinutes");
            }
            catch (Exception ex) {
                throw new Exception($"Error loading Group Download Settings file '{file.FullName}'. Error: {ex.Message}");
            }

            // The value is parsed only to check that it is a valid integer; a bad value stops the
            // load, but the result is not stored in the settings object.
            try {
                GetIntegerValueFromXML(m_document.DocumentElement, "DownloadTimeoutSeconds");
            }
            catch (Exception ex) {
                throw new Exception($"Error loading Group Download Settings file '{file.FullName}'. Error: {ex.Message}");
            }

            // A missing or empty URL node gives an empty string, not an error.
            string groupDownloadURL = "";
            try {
                groupDownloadURL = GetStringValueFromXML(m_document.DocumentElement, "GroupDownloadURL");
            }
            catch (Exception ex) {
                throw new Exception($"Error loading Group Download Settings file '{file.FullName}'. Error: {ex.Message}");
            }

            // Process users tree
            XmlNode userTreeNode = m_document.DocumentElement.SelectSingleNode("Users");
            // The message says "Options" but the node checked is "Users"; a file without a Users
            // element cannot be loaded.
            if (userTreeNode == null) {
                throw new Exception($"Group Download Settings file '{file.FullName}' has wrong format and could not be loaded. Error: Options node not found in document");
            }
            List<EGroupDownloadUserSettings> userSettings = GetUserSettingsFromXML(userTreeNode);

            // Create the object.
            EGroupDownloadSettings groupDownloadSettings = new EGroupDownloadSettings() {
                TimerIntervalMinutes = timerIntervalMinutes,
                BaseURL = groupDownloadURL,
                Users = userSettings
            };

            return groupDownloadSettings;
        }

        /// <summary>
        /// Confirms and saves the GroupDownloadSettings object to file.
        /// </summary>
        /// <param name="groupDownloadSettings"></param>
        /// <returns></returns>
        public bool SaveGroupDownloadSettings(EGroupDownloadSettings groupDownloadSettings) {
            // Writes with XmlSerializer, so the saved layout follows the shape of
            // EGroupDownloadSettings and not the hand-read nodes used by the loader. Existing file
            // contents are replaced.
            FileInfo file = GetGroupDownloadSettingsFile();

            XmlSerializer serializer = new XmlSerializer(typeof(EGroupDownloadSettings));
            // The writer is closed and its file handle released even if Serialize throws.
            using (TextWriter writer = new StreamWriter(file.FullName)) {
                serializer.Serialize(writer, groupDownloadSettings);
                writer.Close();
            }

            // Always returns true; failures show up only as exceptions.
            return true;
        }

        /// <summary>
        /// Returns the GroupDownloadSettings file in the filesystem.
        /// </summary>
        /// <returns></returns>
        private FileInfo GetGroupDownloadSettingsFile() {
            ASDirectory directory = new ASDirectory(ASConfiguration.EApplication.GenericInstance.ApplicationSettings.GetProgramDataDir(PPSDataType.PPS), "Group Download", false);
            FileInfo file = new FileInfo(Path.Combine(((ASPath)directory).Path, "GroupDownloadSettings.xml"));

            return file;
        }

        /// <summary>
        /// Creates the UserSettings object list from an XML node containing a user tree.
        /// </summary>
        /// <param name="xmlNode"></param>
        /// <returns></returns>
        private List<EGroupDownloadUserSettings> GetUserSettingsFromXML(XmlNode xmlNode) {
            List<EGroupDownloadUserSettings> userSettingsList = new List<EGroupDownloadUserSettings>();

            if (xmlNode == null) {
                throw new Exception("Node is missing not found in document");
            }

            // SelectNodes returns an empty list when there are no matches, so a Users node with no
            // User children gives an empty list.
            XmlNodeList userNodes = xmlNode.SelectNodes("User");

            if (userNodes == null) {
                return userSettingsList;
            }

            // Loop users
            foreach (XmlNode userNode in userNodes) {
                EGroupDownloadUserSettings userSettings = new EGroupDownloadUserSettings();
                // A User element without a Name attribute throws NullReferenceException here.
                userSettings.Name = userNode.Attributes["Name"].Value;

                // Process the accounts for this user
                userSettings.Accounts = GetAccountSettingsFromXML(userNode);

                // Add the user
                userSettingsList.Add(userSettings);
            }


            return userSettingsList;
        }

        /// <summary>
        /// Creates the AccountSettings object list from an XML node containing account values.
        /// </summary>
        /// <param name="xmlNode"></param>
        /// <returns></returns>
        private List<EGroupDownloadAccountSettings> GetAccountSettingsFromXML(XmlNode xmlNode) {
            List<EGroupDownloadAccountSettings> accountSettingsList = new List<EGroupDownloadAccountSettings>();

            if (xmlNode == null) {
                throw new Exception("Node is missing not found in document");
            }

            // Each User must contain an Accounts element, otherwise SelectSingleNode returns null
            // and the chained call throws.
            XmlNodeList accountNodes = xmlNode.SelectSingleNode("Accounts").SelectNodes("Account");

            if (accountNodes == null) {
                return accountSettingsList;
            }

            // Loop accounts
            foreach (XmlNode accountNode in accountNodes) {
                EGroupDownloadAccountSettings accountSettings = new EGroupDownloadAccountSettings();
                // An Account without a Name attribute throws NullReferenceException.
                accountSettings.Name = accountNode.Attributes["Name"].Value;
                // A missing or empty PerformDownload counts as false.
                accountSettings.PerformDownload = GetBoolValueFromXML(accountNode, "PerformDownload");

                // Add the account
                accountSettingsList.Add(accountSettings);
            }

            return accountSettingsList;
        }

        /// <summary>
        /// Returns an integer value from a XML document.
        /// </summary>
        /// <param name="xmlNode"></param>
        /// <param name="nodeName"></param>
        /// <returns></returns>
        private int GetIntegerValueFromXML(XmlNode xmlNode, string nodeName) {
            int value = 0;
            if (xmlNode == null) {
                throw new Exception("Node is missing not found in document");
            }

            XmlNode node = xmlNode.SelectSingleNode(nodeName);

            // Value could be empty, so don't return an error in that case.
            if (node != null && node.FirstChild != null) {
                if (!Int32.TryParse(node.FirstChild.Value, out value)) {
                    throw new Exception("Node value doesn't match expected type");
                }
            }

            return value;
        }

        /// <summary>
        /// Returns a string value from a XML document.
        /// </summary>
        /// <param name="xmlNode"></param>
        /// <param name="nodeName"></param>
        /// <returns></returns>
        private string GetStringValueFromXML(XmlNode xmlNode, string nodeName) {
            string value = "";

            if (xmlNode == null) {
                throw new Exception("Node is missing not found in document");
            }

            XmlNode node = xmlNode.SelectSingleNode(nodeName);

            if (node != null && node.FirstChild != null) {
                value = node.FirstChild.Value;
            }

            return value;
        }

        /// <summary>
        /// Returns a bool value from a XML Document.
        /// </summary>
        /// <param name="xmlNode"></param>
        /// <param name="nodeName"></param>
        /// <returns></returns>
        private bool GetBoolValueFromXML(XmlNode xmlNode, string nodeName) {
            bool value = false;
            if (xmlNode == null) {
                throw new Exception("Node is missing not found in document");
            }

            XmlNode node = xmlNode.SelectSingleNode(nodeName);

            // Value could be empty, so don't return an error in that case.
            if (node != null && node.FirstChild != null) {
                if (!Boolean.TryParse(node.FirstChild.Value, out value)) {
                    throw new Exception("Node value doesn't match expected type");
                }
            }

            return value;
        }
    }
}
