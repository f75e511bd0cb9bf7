/*
 * Keyed repository contract offering lookup, containment checks, bulk retrieval and clearing, and
 * also enumerable.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using System;
using System.Collections;
using System.Collections.Generic;

namespace SelnoTix.Domain.ASMediator
{
    /// <summary>
    /// The constraint makes every item Identifiable by the same key type that GetData and
    /// ContainsKey take.
    /// </summary>
    public interface IMGenericRepository<IdentifiyerType, DataType> : IEnumerable<DataType> where DataType : Identifiable<IdentifiyerType> {
        DataType GetData(IdentifiyerType key);
        Boolean ContainsKey(IdentifiyerType key);
        Boolean ContainsValue(DataType value);
        ICollection<DataType> GetAllData();
        void Clean();
    }
}
