/*
 * Writes an install log item directly to SQL Server. It inserts one installlog row and reads back
 * that row's new identity. It then uses that id to insert one installlogicao row per ICAO code,
 * all on a connection opened and closed within the call.
 */
using System;
using System.Data.SqlClient;
using SelnoTix.Interfaces;

namespace SelnoTix.Domain.InstallLogItems.Mediator
{
    public class MInstallLogAdapterServer : IMInstallLogAdapter
    {
        private readonly string m_ConnectionString;

        public MInstallLogAdapterServer(string connectionString)
        {
            m_ConnectionString = connectionString;
        }

        #region IMInstallLogAdapter Members

        public void LogInstall(IEInstallLogItem logItem)
        {
            try
            {
                using (var conn = new SqlConnection(m_ConnectionString))
                {
                    conn.Open();
                    var command = new SqlCommand("insert into installlog (PPSVersion,WorkstationName,InstallType,WindowsLoginName,ActivityType,OS,OSVersion,OSServicePack) values " +
                                                 "(@PPSVersion,@WorkstationName,@InstallType,@WindowsLoginName,@ActivityType,@OS,@OSVersion,@OSServicePack);SELECT SCOPE_IDENTITY()", conn);
                    // Null properties become DBNull, because a parameter whose value is null
                    // counts as not supplied and the insert fails; the seven lines below follow
                    // the same rule.
                    command.Parameters.AddWithValue("PPSVersion", (object)logItem.PPSVersion ?? DBNull.Value);
                    command.Parameters.AddWithValue("WorkstationName", (object)logItem.WorkstationName ?? DBNull.Value);
                    command.Parameters.AddWithValue("InstallType", (object)logItem.InstallType ?? DBNull.Value);
                    command.Parameters.AddWithValue("WindowsLoginName", (object)logItem.WindowsLoginName ?? DBNull.Value);
                    command.Parameters.AddWithValue("ActivityType", (object)logItem.ActivityType ?? DBNull.Value);
                    command.Parameters.AddWithValue("OS", (object)logItem.OS ?? DBNull.Value);
                    command.Parameters.AddWithValue("OSVersion", (object)logItem.OSVersion ?? DBNull.Value);
                    command.Parameters.AddWithValue("OSServicePack", (object)logItem.OSServicePack ?? DBNull.Value);
                    // ExecuteScalar returns the first column of the result, here the
                    // SCOPE_IDENTITY value generated by the insert above in this scope.
                    var installLogId = command.ExecuteScalar();

                    // The second command reuses the open connection; installid is added once at
                    // index 0 and stays for every code.
                    command = new SqlCommand("insert into installlogicao (installid,icao) values(@installid, @icao)", conn);
                    command.Parameters.AddWithValue("installid", installLogId);
                    foreach (string icao in logItem.ICAOCodes)
                    {
                        command.Parameters.AddWithValue("icao", icao);
                        command.ExecuteNonQuery();
                        // Removing index 1 drops this pass's icao parameter, so exactly one icao
                        // value is bound on each ExecuteNonQuery; an empty array writes no rows.
                        command.Parameters.RemoveAt(1);
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
        }

        #endregion
    }
}
