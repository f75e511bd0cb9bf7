using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Runtime.Serialization.Formatters;

namespace SelnoTix.Domain.ASInterfaces.AdapterInterfaces
{
    /// <summary>
    /// Factory for creating adapters
    /// </summary>
    /// <typeparam name="IdentifierType">Type of identifier</typeparam>
    /// <typeparam name="DataType">Type of object which is read by adapter</typeparam>
    public interface IMAdapterFactory<IdentifierType, DataType> where IdentifierType : IEquatable<IdentifierType> where DataType : Identifiable<IdentifierType>, IEquatable<DataType>
    {
        IMGenericAdapter<IdentifierType, DataType> GetAdapter(IAddress address);
    }
}
