/*
 * Deletes a registry key when a named value under it holds a date older than a given number of
 * days. The constructor reads root, key, value name, day count, compare type, delete level and
 * subkey search from the action XML. ExecuteAction loads the key's settings tree and asks
 * isValueInTree for a match. It then deletes, through FActionDeleteRegistryKey, either the subkey
 * where the match was found or the configured top key. A key that cannot be read ends the action
 * without change, while a malformed date or day count throws.
 */
using System;
using System.Globalization;
using SelnoTix.Foundation.ConfigurationsFoundation.Exceptions;

namespace SelnoTix.Setup.MigrationTool
{
    /// <summary>
    /// Provides methods for performing a delete-registry-key action.
    /// </summary>
    public class FXmlActionDeleteRegistryKey : FXmlAction
    {
        private FActionRegistry.RegistryRoot m_Root;
        private string m_Key = null;
        private string m_ValueName = null;
        private string m_CompareToValue = null;
        private CompareType m_CompareType;
        private bool m_SearchSubKeys = false;
        private DeleteLevel m_DeleteLevel;

        /// <summary>
        /// Only OlderThanDays is defined; any other value makes isValueInTree return false.
        /// </summary>
        private enum CompareType
        {
            OlderThanDays
        }

        /// <summary>
        /// Subkey deletes the key where the value was found. Topkey deletes the configured Key even
        /// when the match was in a deeper subkey.
        /// </summary>
        private enum DeleteLevel
        {
            Subkey,
            Topkey
        }

        /// <summary>
        /// Initializes a new instance of the FXmlActionDeleteRegistryKey class.
        /// </summary>
        /// <param name="parent">Parent handler.</param>
        /// <param name="loader">Parent loader.</param>
        /// <param name="actionParms">Action parameters.</param>
        /// <param name="defaultValues">Default values for parameters.</param>
        /// <param name="isDefaultAction">Defines if this FXmlAction is a default action.</param>
        public FXmlActionDeleteRegistryKey(FMigrationHandler parent, FMigrationLoader loader, System.Xml.XmlNode actionParms, FXmlAction defaultValues, bool isDefaultAction)
            : base(parent, loader, actionParms, defaultValues, isDefaultAction)
        {
            m_Root = FActionRegistry.RootStringToEnum(GetParameterString("Root", false));
            m_Key = GetParameterString("Key", true);
            m_ValueName = GetParameterString("Name", true);
            // Holds the day count as text. It is parsed as an integer only once a non-empty value
            // is found, so a bad day count fails only at that point.
            m_CompareToValue = GetParameterString("Value", true);
            m_CompareType = (CompareType)GetParameterEnum("CompareType", typeof(CompareType), true);
            // Defaults to Subkey when the parameter is absent.
            m_DeleteLevel = (DeleteLevel)GetParameterEnum("DeleteLevel", typeof(DeleteLevel), false, DeleteLevel.Subkey);
            m_SearchSubKeys = GetParameterBool("SearchSubkeys", false, false);
        }

        /// <summary>
        /// Deletes the registry key.
        /// </summary>
        protected override void ExecuteAction()
        {
            SelnoTix.Foundation.ConfigurationsFoundation.FRegistrySettings setting;
            try
            {
                // If reading the key throws SolroTecException, the action ends with nothing
                // deleted and no updates recorded.
                setting = FActionRegistry.GetKeySettings(m_Root, m_Key, false, false);
            }
            catch (SolroTecException)
            {
                return;
            }
            SelnoTix.Foundation.ConfigurationsFoundation.FSettingsTree tree = (SelnoTix.Foundation.ConfigurationsFoundation.FSettingsTree) setting.GetAllSettings();
            string foundOnKey = "";

            // foundOnKey is only meaningful when this returns true.
            if (isValueInTree(tree, out foundOnKey))
            {
                FActionDeleteRegistryKey action = null;
                switch (m_DeleteLevel)
                {
                    case DeleteLevel.Subkey:
                        action = new FActionDeleteRegistryKey(m_Root, BackupPath, foundOnKey);
                        break;
                    case DeleteLevel.Topkey:
                        action = new FActionDeleteRegistryKey(m_Root, BackupPath, m_Key);
                        break;
                }
                if (action != null)
                {
                    executeAction(action);
                    SetHasDoneUpdates();
                }
            }
        }

        /// <summary>
        /// Determines if the registry key contains the specified value for the specified name.
        /// </summary>
        /// <param name="tree">registry key tree</param>
        /// <param name="foundOnKey">the full name of the found registry key</param>
        /// <returns>True if the value-name pair was found. Otherwise False.</returns>
        private bool isValueInTree(SelnoTix.Foundation.ConfigurationsFoundation.FSettingsTree tree, out string foundOnKey)
        {
            foundOnKey = "";

            // An absent or empty value reads as empty. This sends the search into subkeys instead
            // of comparing.
            string value = tree.GetValue(m_ValueName, "");
            if (value != "")
            {
                switch (m_CompareType)
                {
                    case CompareType.OlderThanDays:
                        // The stored value is parsed with a short date pattern of year, month and
                        // day separated by dots. A failed parse is rethrown as an exception naming
                        // the value.
                        DateTimeFormatInfo dtFormat = new DateTimeFormatInfo();
                        dtFormat.ShortDatePattern = "yyyy.MM.dd";
                        DateTime dateTime;
                        try
                        {
                            dateTime = Convert.ToDateTime(value, dtFormat);
                        }
                        catch (Exception)
                        {
                            throw new Exception(string.Format("Date '{0}' to compare to, has an invalid format. Format should be yyyy.mm.dd.", value));
                        }
                        int days;
                        try
                        {
                            days = Convert.ToInt32(m_CompareToValue);
                        }
                        catch (Exception)
                        {
                            throw new Exception(string.Format("Numbers of days '{0}' has is not a valid integer.", m_CompareToValue));
                        }

                        // The date must be strictly older than the cut-off. For example, with days
                        // 30 a date more than 30 days before today matches, while a date exactly
                        // 30 days back does not.
                        if (DateTime.Today.AddDays(0 - days) > dateTime)
                        {
                            // Keeps the text after the first backslash of the tree's full name, so
                            // 'A\B\C' becomes 'B\C'. The Subkey delete level passes this path on.
                            foundOnKey = tree.FullName.Substring(tree.FullName.IndexOf('\\') + 1);
                            return true;
                        }
                        else
                        {
                            // A value that is present but not old enough stops the search here;
                            // subkeys of this key are not examined.
                            return false;
                        }
                    default:
                        return false;
                }
            }
            else
            {
                // look in subtree
                if (m_SearchSubKeys)
                {
                    // Searches depth-first over child trees only. The first matching subkey wins,
                    // and its path comes back through foundOnKey.
                    foreach (SelnoTix.Foundation.ConfigurationsFoundation.FSettingsItem item in tree.Items)
                    {
                        if (item is SelnoTix.Foundation.ConfigurationsFoundation.FSettingsTree && isValueInTree((SelnoTix.Foundation.ConfigurationsFoundation.FSettingsTree)item, out foundOnKey))
                        {
                            return true;
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Returns a string identifying the FXmlAction instance.
        /// </summary>
        public override string Type
        {
            get { return this.GetType().ToString(); }
        }
    }
}
