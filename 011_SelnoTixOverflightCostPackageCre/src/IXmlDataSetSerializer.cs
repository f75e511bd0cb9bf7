/*
 * Declares conversion between typed data sets and their XML records. New records default to Draft
 * unless a state is given.
 */
using System;
using System.Collections.Generic;
using SelnoTix.OverflightCost.XmlSchema;

namespace SelnoTix.OverflightCost.PackageCreation.DataSet.Core
{
    public interface IXmlDataSetSerializer
    {
        XmlDataSet Serialize<T>(string type, T data, IEnumerable<Guid> references, DataSetApprovalStates state = DataSetApprovalStates.Draft) where T : DataSetBase;

        TypedDataSet<T> Deserialize<T>(XmlDataSet xmlDataSet) where T : DataSetBase;
    }
}
