using System;
using System.Collections.Generic;
using SelnoTix.Domain.ASInterfaces.AdapterInterfaces;
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.Domain.ASMediator
{
    /// <summary>
    /// Base of the data managers: hands out one repository per location, built from the address
    /// that the manager's locator gives for it and an adapter from the manager's adapter factory.
    /// A default location stands for its actual location; a complex (sequenced) location gets a
    /// composite repository over the repositories of its parts.
    /// </summary>
    public abstract class MBaseManager<IdentifierType, DataType>
        where IdentifierType : IEquatable<IdentifierType>
        where DataType : Identifiable<IdentifierType>, IEquatable<DataType>
    {
        private readonly Dictionary<ILocation, IMGenericRepository<IdentifierType, DataType>> m_Repositories
            = new Dictionary<ILocation, IMGenericRepository<IdentifierType, DataType>>();
        private readonly object m_Lock = new object();

        protected virtual MGenericCompositeRepository<IdentifierType, DataType> GetCompositeRepoType()
            => throw new NotSupportedException(GetType().Name + " has no composite repository.");

        protected virtual MGenericRepository<IdentifierType, DataType> instantiateRepository(IMGenericAdapter<IdentifierType, DataType> adapter)
            => new MGenericRepository<IdentifierType, DataType>(adapter);

        protected virtual IMAdapterFactory<IdentifierType, DataType> getAdapterFacotry()
            => throw new NotSupportedException(GetType().Name + " has no adapter factory.");

        protected virtual IMLocator GetLocator()
            => throw new NotSupportedException(GetType().Name + " has no locator.");

        protected virtual IMGenericAdapter<IdentifierType, DataType> getAdapter(IAddress address)
            => getAdapterFacotry().GetAdapter(address);

        /// <summary>
        /// The repository for the location, built on first request and kept; reload builds it anew.
        /// withPermissions is taken from the callers; no permission filtering is done here.
        /// </summary>
        protected IMGenericRepository<IdentifierType, DataType> GetGenericRepository(ILocation location, bool reload = false, bool withPermissions = true)
        {
            if (location == null)
                throw new ArgumentNullException(nameof(location));

            if (location.IsDefaultLocation && location is IDefaultLocation defaultLocation)
                location = defaultLocation.ActualLocation;

            if (location.IsComplexLocation && location is ISequencedLocation sequence)
            {
                MGenericCompositeRepository<IdentifierType, DataType> composite = GetCompositeRepoType();
                foreach (ILocation part in sequence)
                {
                    composite.AddRepository(GetGenericRepository(part, reload, withPermissions));
                }
                return composite;
            }

            lock (m_Lock)
            {
                if (reload)
                    m_Repositories.Remove(location);

                if (!m_Repositories.TryGetValue(location, out IMGenericRepository<IdentifierType, DataType> repository))
                {
                    IAddress address = GetLocator().ResolveLocation(location);
                    repository = instantiateRepository(getAdapter(address));
                    m_Repositories.Add(location, repository);
                }
                return repository;
            }
        }

        /// <summary>
        /// Cleans and forgets every repository handed out; the next request builds them anew.
        /// </summary>
        public virtual void Clean()
        {
            lock (m_Lock)
            {
                foreach (IMGenericRepository<IdentifierType, DataType> repository in m_Repositories.Values)
                    repository.Clean();
                m_Repositories.Clear();
            }
        }
    }
}
