/*
 * Holds the read-only description shared by every stored data set: its key, creation time, author,
 * approval state, load flag and the keys of the data sets it references. Derived types add the
 * payload.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.OverflightCost.PackageCreation.DataSet.Core
{
    public abstract class DataSetMetaData
    {
        private readonly IReadOnlyCollection<Guid> references;

        protected DataSetMetaData(Guid key, DateTime createdAt, string createdBy, IEnumerable<Guid> references, DataSetApprovalStates approvalState, bool isDataLoaded)
        {
            Key = key;
            CreatedAt = createdAt;
            CreatedBy = createdBy;
            // A null reference list becomes empty. The input is also copied into a list, so later
            // changes to the caller's sequence do not show here.
            this.references = (references ?? Enumerable.Empty<Guid>()).ToList();
            ApprovalState = approvalState;
            IsDataLoaded = isDataLoaded;
        }

        public Guid Key { get; private set; }

        public IEnumerable<Guid> References { get { return references; } }

        public DateTime CreatedAt { get; private set; }

        public string CreatedBy { get; private set; }

        public DataSetApprovalStates ApprovalState { get; private set; }

        public bool IsDataLoaded { get; private set; }
    }
}
