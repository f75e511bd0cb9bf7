/*
 * Declares a registry of managers: register one, check whether one is initialised, or resolve one.
 */
using ASInterfaces.ManagerInterfaces;
using System;

namespace SelnoTix.Domain.ASInterfaces.ManagerInterfaces.ManagerRepository
{
    public interface IManagersRepository
    {
        /// <summary>
        /// Takes a manager type, while ResolveManager takes an entity type.
        /// </summary>
        bool IsManagerInitialised(Type managerType);
        void RegisterManager(IManager newManager);
        IManager ResolveManager(Type entityType);
    }
}
