/*
 * Runs a single SQL command text against a connection string with ExecuteNonQuery, opening the
 * connection and disposing it on each execution. Rollback does nothing, and ToString returns the
 * command text for the log.
 */
namespace SelnoTix.Setup.MigrationTool
{
    using System.Data.SqlClient;
    using System.Xml.Serialization;
    public class FActionSql : FAction
    {
        private string m_connection;
        private string m_command;

        public FActionSql() 
            :base()
        {}

        /// <summary>
        /// Implicitly calls the parameterless base constructor, so BackupName and DestinationName
        /// stay null.
        /// </summary>
        public FActionSql(string connectionString, string sqlCommand)
        {
            m_connection = connectionString;
            m_command = sqlCommand;
        }

        public override string GetBackupName(System.Guid guid)
        {
            return "";
        }

        protected override void ExecuteActionCode(FMigrationHandler parent)
        {
            using (SqlConnection connection = new SqlConnection(m_connection))
            {
                SqlCommand command = new SqlCommand(m_command, connection);
                connection.Open();
                command.ExecuteNonQuery();
            }
        }

        public override void RollBack()
        {
        }

        public override string ToString()
        {
            return m_command;
        }
    }
}
