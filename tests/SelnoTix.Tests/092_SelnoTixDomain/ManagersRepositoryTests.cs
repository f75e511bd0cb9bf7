/*
 * Checks the argument guards of the managers registry. A type that is not a manager fails with
 * ArgumentException, a null registration fails with an exception of assert severity, and a
 * per-user instance needs a non-null user.
 */
using System;
using ASInterfaces.ManagerInterfaces;
using SelnoTix.Domain.ASMediator;
using SelnoTix.Domain.ASMediator.Exceptions;
using SelnoTix.Domain.ManagerRepository;
using SelnoTix.Utility.ASErrorHandling;
using Xunit;

namespace SelnoTix.Tests.DomainPlumbing
{
    public class ManagersRepositoryTests
    {
        // The application-wide registry accepts only manager types and generic managers.
        [Fact]
        public void GenericRepositoryRejectsNonManagersAndNonGenericManagers()
        {
            // Built with a null argument, the repository still reports itself generic.
            var repository = new MGenericManagersRepository(null);
            Assert.True(repository.IsGeneric);
            Assert.False(repository.IsManagerInitialised(typeof(ISettingsManager)));
            // An unregistered manager interface gives false, while string, which is not a manager
            // type, throws.
            Assert.Throws<ArgumentException>(() => repository.IsManagerInitialised(typeof(string)));
            Assert.Throws<ArgumentException>(() => repository.ResolveManager(typeof(string)));
            var e = Assert.Throws<ASMediatorException>(() => repository.RegisterManager(null));
            Assert.Equal(SeverityLevel.Assert, e.SeverityLevel);
        }

        // A per-user repository needs a user.
        [Fact]
        public void UserInstanceNeedsAUser()
        {
            Assert.Throws<ArgumentNullException>(() => new MGenericManagersRepository(null).UserInstance(null));
        }
    }
}
