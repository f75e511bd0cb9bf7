/*
 * Declares a factory that builds a manager for an entity type, given the repository that will own
 * it.
 */
using System;
using SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository;
using ASInterfaces.ManagerInterfaces;

namespace ASInterfaces.ManagerInterfaces
{
    public interface IManagerFactory
    {
        IManager CreateManager(Type entityType, IManagersRepository owner);
    }
}
