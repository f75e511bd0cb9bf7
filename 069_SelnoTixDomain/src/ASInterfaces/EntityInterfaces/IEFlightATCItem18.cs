/*
 * Declares a mutable Item 18 container. Text enters through the Append overloads, and entries
 * leave by entry object, field enum or field name. CSV remarks have their own members:
 * ClearCsvRemarks, RefreshCsvRemarks from a set of IEATCRemarks, and AppendCsvRemarks. Clone
 * returns another IEFlightATCItem18, and GetFieldListCopy returns the entries as a
 * List<IATCItem18Entry>.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces
{
    public interface IEFlightATCItem18
    {
        string Item18Prefix { get; set; }
        bool ShouldOverwriteExistingValues { get; set; }
        bool IsLockedForUpdates { get; set; }

        bool IsValid { get; }
        void ClearCsvRemarks();
        void RefreshCsvRemarks(IEnumerable<IEATCRemarks> atcRemarks);

        IEFlightATCItem18 Clone();
        List<IATCItem18Entry> GetFieldListCopy();

        void RemoveRMKData(string nameOfData);
        void Append(string item18Text);
        void Append(string item18Text, bool overwriteExisting);
        /// <summary>
        /// Each Append overload adds one flag to the one before it: first overwriteExisting, then
        /// bypassLock, which relates to IsLockedForUpdates.
        /// </summary>
        void Append(string item18Text, bool overwriteExisting, bool bypassLock);
        void AppendCsvRemarks(string atcRemark);
        void Clear();

        void RemoveField(IATCItem18Entry item18Field);
        void RemoveField(Item18Fields field);
        /// <summary>
        /// exactMatch is the only option offered beyond the field itself.
        /// </summary>
        void RemoveField(Item18Fields field, bool exactMatch);
        void RemoveField(string fieldName);
        string GetValidationError();
    }
}
