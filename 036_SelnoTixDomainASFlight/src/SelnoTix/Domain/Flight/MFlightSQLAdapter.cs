using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASFlight.FlightSpecification;
using SelnoTix.Domain.ASFlight.Mediator.Adapters;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;

namespace SelnoTix.Domain.Flight
{
    /// <summary>
    /// The flights of a database: written through MFlightDBTransaction on the connection string.
    /// No file names a table that flights are read from, so reads are not supported.
    /// </summary>
    public class MFlightSQLAdapter : IMFlightFoundationAdapter
    {
        private readonly string m_ConnectionString;

        public MFlightSQLAdapter(string connectionString)
        {
            m_ConnectionString = connectionString;
        }

        public IEnumerable<EFlightSpecification> GetAllData()
        {
            throw new NotSupportedException("Flights are not read from a database.");
        }

        public EFlightSpecification GetData(Guid identifier)
        {
            throw new NotSupportedException("Flights are not read from a database.");
        }

        public void Clean()
        {
        }

        public IMTransactionBase<Guid, EFlightSpecification> StartTransaction()
        {
            return new MFlightDBTransaction(m_ConnectionString);
        }
    }
}
