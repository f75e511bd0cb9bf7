/*
 * Pairs data set metadata with a deserialized object of type T, as built from an XmlDataSet.
 */
using System;
using System.Collections.Generic;

namespace SelnoTix.OverflightCost.PackageCreation.DataSet.Core
{
    public class TypedDataSet<T> : DataSetMetaData where T: class
    {
        public TypedDataSet(Guid key, DateTime createdAt, string createdBy, T data, IEnumerable<Guid> references, DataSetApprovalStates approvalState, bool isDataLoaded):
            base(key, createdAt, createdBy, references, approvalState, isDataLoaded)
        {
            Data = data;
        }

        public T Data { get; private set; }
    }
}
