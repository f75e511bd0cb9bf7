/*
 * Holds a data set's metadata along with its payload as raw XML text and its type name.
 */
using System;
using System.Collections.Generic;

namespace SelnoTix.OverflightCost.PackageCreation.DataSet.Core
{
    public class XmlDataSet : DataSetMetaData
    {
        public XmlDataSet(Guid key, DateTime createdAt, string createdBy, string data, string type, IEnumerable<Guid> references, DataSetApprovalStates approvalState, bool isDataLoaded) :
            base(key, createdAt, createdBy, references, approvalState, isDataLoaded)
        {
            Data = data;
            Type = type;
        }

        public string Data { get; private set; }

        public string Type { get; private set; }

        /// <summary>
        /// Runs the factory on the XML text and copies every metadata value into a new
        /// TypedDataSet. An exception thrown by the factory reaches the caller.
        /// </summary>
        public TypedDataSet<T> CreateTypedDataSet<T>(Func<string, T> dataFactory) where T: class
        {
            var data = dataFactory(Data);

            return new TypedDataSet<T>(Key, CreatedAt, CreatedBy, data, References, ApprovalState, IsDataLoaded);
        }
    }
}
