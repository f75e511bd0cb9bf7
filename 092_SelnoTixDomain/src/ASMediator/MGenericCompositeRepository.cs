using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASMediator
{
    /// <summary>
    /// One repository over the repositories of a sequence of locations, in the order they were
    /// added. Where several hold the same key, the first item for which HasPrimaryKeyPrecedence
    /// is true wins, else the one from the first repository.
    /// </summary>
    public abstract class MGenericCompositeRepository<IdentifierType, DataType> : IMGenericRepository<IdentifierType, DataType>
        where IdentifierType : IEquatable<IdentifierType>
        where DataType : Identifiable<IdentifierType>, IEquatable<DataType>
    {
        private readonly List<IMGenericRepository<IdentifierType, DataType>> m_Repositories = new List<IMGenericRepository<IdentifierType, DataType>>();

        protected abstract bool HasPrimaryKeyPrecedence(DataType dataObj);

        public void AddRepository(IMGenericRepository<IdentifierType, DataType> repository)
            => m_Repositories.Add(repository);

        public DataType GetData(IdentifierType key)
            => pick(m_Repositories.Where(r => r.ContainsKey(key)).Select(r => r.GetData(key)));

        public bool ContainsKey(IdentifierType key)
            => m_Repositories.Any(r => r.ContainsKey(key));

        public bool ContainsValue(DataType value)
            => m_Repositories.Any(r => r.ContainsValue(value));

        public ICollection<DataType> GetAllData()
            => merge(m_Repositories.SelectMany(r => r.GetAllData()));

        public void Clean()
            => m_Repositories.ForEach(r => r.Clean());

        /// <summary>
        /// Calls the calling method, by its name, on every member repository and merges what they
        /// return.
        /// </summary>
        protected ICollection<DataType> CombineResults(object argument, [CallerMemberName] string methodName = null)
            => merge(m_Repositories.SelectMany(r => (IEnumerable<DataType>)invoke(r, methodName, argument) ?? Enumerable.Empty<DataType>()));

        /// <summary>
        /// Calls the named method on the member repositories in order and returns the first
        /// non-null result.
        /// </summary>
        protected DataType FindFirstFromMethod(string methodName, params object[] arguments)
        {
            foreach (var repository in m_Repositories)
            {
                object result = invoke(repository, methodName, arguments);
                if (result != null)
                    return (DataType)result;
            }
            return default(DataType);
        }

        public IEnumerator<DataType> GetEnumerator()
            => GetAllData().GetEnumerator();

        IEnumerator IEnumerable.GetEnumerator()
            => GetEnumerator();

        private static object invoke(object repository, string methodName, params object[] arguments)
        {
            MethodInfo method = repository.GetType().GetMethod(methodName, arguments.Select(a => a == null ? typeof(object) : a.GetType()).ToArray())
                ?? repository.GetType().GetMethods().FirstOrDefault(m => m.Name == methodName && m.GetParameters().Length == arguments.Length);
            if (method == null)
                throw new ASMediatorException("The repository " + repository.GetType().Name + " has no method " + methodName + ".");
            return method.Invoke(repository, arguments);
        }

        private DataType pick(IEnumerable<DataType> candidates)
        {
            List<DataType> list = candidates.ToList();
            int precedent = list.FindIndex(HasPrimaryKeyPrecedence);
            return precedent >= 0 ? list[precedent] : list.FirstOrDefault();
        }

        private ICollection<DataType> merge(IEnumerable<DataType> items)
            => items.GroupBy(i => i.GetIdentifier()).Select(g => pick(g)).ToList();
    }
}
