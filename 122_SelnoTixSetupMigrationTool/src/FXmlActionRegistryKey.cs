using System;
using System.Xml;
using SelnoTix.Foundation.ConfigurationsFoundation.Exceptions;

namespace SelnoTix.Setup.MigrationTool
{
	/// <summary>
	/// Provides methods for performing a move-registry-key or copy-registry-key action.
	/// </summary>
    public class FXmlActionRegistryKey : FXmlAction
	{
		public enum RegistryAction
		{
			Copy,
			Move
		}

        private RegistryAction m_action;
        private string m_FromKey = null;
        private string m_ToKey = null;
        private FActionRegistry.RegistryRoot m_Root;

		/// <summary>
        /// Initializes a new instance of the FXmlActionRegistryKey class.
        /// </summary>
        /// <param name="registryAction">Type of registry action. f.ex. move or copy.</param>
        /// <param name="parent">Parent handler.</param>
        /// <param name="loader">Parent loader.</param>
        /// <param name="actionParms">Action parameters.</param>
        /// <param name="defaultValues">Default values for parameters.</param>
        /// <param name="isDefaultAction">Defines if this FXmlAction is a default action.</param>
        public FXmlActionRegistryKey(RegistryAction registryAction, FMigrationHandler parent, FMigrationLoader loader, System.Xml.XmlNode actionParms, FXmlAction defaultValues, bool isDefaultAction)
			: base(parent, loader, actionParms, defaultValues, isDefaultAction)
		{
            m_action = registryAction;
            m_Root = FActionRegistry.RootStringToEnum(GetParameterString("Root", false));
            m_FromKey = GetParameterString("FromKey", true);
            m_ToKey = GetParameterString("ToKey", true);
		}

		protected override void ExecuteAction()
		{
            SelnoTix.Foundation.ConfigurationsFoundation.FRegistrySettings setting;
            try
            {
                // A missing source key is logged as a no-op action and is not treated as an error.
                setting = FActionRegistry.GetKeySettings(m_Root, this.FromKey, false, true);
            }
            catch (SolroTecException)
            {
                FAction actionNoOperation = new FActionNoOperation($"RegistryKey {this.FromKey} not found and ignored");
                executeAction(actionNoOperation);
                return;
            }

            SelnoTix.Foundation.ConfigurationsFoundation.FSettingsTree tree = (SelnoTix.Foundation.ConfigurationsFoundation.FSettingsTree) setting.GetAllSettings();

            FAction action;
            // The target key is created only if reading it fails. An existing target receives the
            // copy directly.
            try
            {
                FActionRegistry.GetKeySettings(m_Root, this.ToKey, false, false);
            }
            catch (SolroTecException)
            {
                action = new FActionCreateRegistryKey(m_Root, BackupPath, ToKey);
                executeAction(action);
            }
            action = new FActionCopyRegistryKey(m_Root, BackupPath, tree, ToKey);
            executeAction(action);
            SetHasDoneUpdates();

			// In debug mode a move acts like a copy and keeps the source key.
			if (!DebugEnabled && m_action == RegistryAction.Move)
			{
                action = new FActionDeleteRegistryKey(m_Root, BackupPath, FromKey);
				executeAction(action);
			}
		}
		
		#region Properties
		/// <summary>
		/// Returns the name of the from key from which files should be copied.
		/// </summary>
		public string FromKey
		{
			get { return m_FromKey; }
		}

		/// <summary>
		/// Returns the name of the to key to which files should be copied.
		/// </summary>
		public string ToKey
		{
			get { return m_ToKey; }
		}
		#endregion

		#region Methods
		/// <summary>
		/// Returns a string identifying the FXmlAction instance.
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			return base.ToString() + " " + this.FromKey + "," + this.ToKey;
		}
		#endregion

        #region | Overrides          |
        /// <summary>
        /// Returns a string identifying the FXmlAction instance.
        /// </summary>
        public override string Type
        {
            get { return this.GetType().ToString(); }
        }
        #endregion
    }
}
