/*
 * Migration action that runs one SQL command: the connection string and the command text come from
 * its parameters and are passed to FActionSql, which runs them.
 */
using System.Xml;

namespace SelnoTix.Setup.MigrationTool
{
    public class FXmlActionSql : FXmlAction
    {
        private string m_connectionString;
        private string m_sql;

        public FXmlActionSql(FMigrationHandler parent, FMigrationLoader loader, XmlNode actionParms, FXmlAction defaultValues, bool isDefaultAction)
            : base(parent, loader, actionParms, defaultValues, isDefaultAction)
        {
            m_connectionString = GetParameterString("ConnectionString", true, null);
            m_sql = GetParameterString("Command", true, null);
        }

        protected override void ExecuteAction()
        {
            FActionSql FActionSql = new FActionSql(m_connectionString, m_sql);
            executeAction(FActionSql);
        }


        public override string Type => GetType().ToString();
    }
}
