/*
 * Migration action that moves credentials stored in the registry: it reads the overwrite flag, an
 * account path and the item to migrate from its parameters, and hands them to
 * FActionSpecialMoveRegistryKeyCredentials.
 */
using System.Xml;

namespace SelnoTix.Setup.MigrationTool
{
    public class FXmlActionSpecialMoveRegistryCredentials : FXmlAction
    {
        private bool m_Overwrite;
        private string m_AccountPath = "";
        private MigrateItem m_MigrateItem = MigrateItem.Accounts;

        public FXmlActionSpecialMoveRegistryCredentials(FMigrationHandler parent, FMigrationLoader loader, XmlNode actionParms, FXmlAction defaultValues, bool isDefaultAction)
            : base(parent, loader, actionParms, defaultValues, isDefaultAction)
        {
            m_Overwrite = GetParameterBool("OverwriteExistent", false, false);
            m_AccountPath = GetParameterString("AccountPath", false, "");
            m_MigrateItem = (MigrateItem)GetParameterEnum("MigrateItem", typeof(MigrateItem), true, null);
        }

        protected override void ExecuteAction()
        {
            FAction action = new FActionSpecialMoveRegistryKeyCredentials(BackupPath, m_Overwrite, m_AccountPath, m_MigrateItem);
            executeAction(action);
            // Marked as having done updates only after the action returns; if the action throws,
            // this line is not reached.
            SetHasDoneUpdates();
        }

        public override string ToString()
        {
            return "Migrate registry credentials.";
        }

        public override string Type => GetType().ToString();
    }
}
