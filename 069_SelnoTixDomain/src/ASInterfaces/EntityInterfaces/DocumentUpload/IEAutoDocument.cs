/*
 * A named document keyed by a string Id and equatable with other IEAutoDocument values.
 */
using System;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASInterfaces.EntityInterfaces.DocumentUpload
{
    public interface IEAutoDocument: Identifiable<string>, IEquatable<IEAutoDocument>
    {
        string Name { get; }
        string Id { get; }
    }
}
