/*
 * Provides the exception for a forbidden change of a data set's approval state. The constructor is
 * private, so instances come only from the static factory, which builds the message.
 */
using System;

namespace SelnoTix.OverflightCost.PackageCreation.DataSet.Core
{
    /// <summary>
    /// Exception class used by DataSetService errors.
    /// </summary>
    public class DataSetException : ApplicationException
    {
        /// <summary>
        /// Ctor
        /// </summary>
        private DataSetException(string message, Exception innerException = null) : base(message, innerException)
        {
        }

        public static DataSetException InvalidStateChange(DataSetMetaData dataSet, DataSetApprovalStates targetState)
        {
            // Reads ApprovalState and Key from dataSet to build the message, so a null dataSet
            // fails here.
            return new DataSetException($"Invalid state change! State change '{dataSet.ApprovalState.ToString()}' -> '{targetState.ToString()}' is not allowed (Key: {dataSet.Key})");
        }

    }
}
