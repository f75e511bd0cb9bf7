using System;
using System.Data;
using System.Data.SqlClient;

using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASMediator.Managers
{
    /// <summary>
    /// A transaction whose operations run as SQL commands in one database transaction on the
    /// SQL Server that the connection string names.
    /// </summary>
    public abstract class MGenericDBTransaction<IdentifierType, DataType> : MGenericTransaction<IdentifierType, DataType>
        where IdentifierType : IEquatable<IdentifierType>
        where DataType : Identifiable<IdentifierType>, IEquatable<DataType>
    {
        private readonly string m_ConnectionString;
        private SqlConnection m_Connection;
        private SqlTransaction m_Transaction;

        protected MGenericDBTransaction(string connectionString)
        {
            m_ConnectionString = connectionString;
        }

        /// <summary>
        /// A command on the open connection, enlisted in the running transaction.
        /// </summary>
        protected IDbCommand createSqlCommand(string sql)
            => new SqlCommand(sql, m_Connection, m_Transaction);

        protected override void InitializeExecution()
        {
            m_Connection = new SqlConnection(m_ConnectionString);
            m_Connection.Open();
            m_Transaction = m_Connection.BeginTransaction();
        }

        protected override void Commit()
            => m_Transaction.Commit();

        protected override void Rollback()
            => m_Transaction?.Rollback();

        protected override void FinalizeExecution()
        {
            m_Transaction?.Dispose();
            m_Connection?.Dispose();
            m_Transaction = null;
            m_Connection = null;
        }
    }
}
