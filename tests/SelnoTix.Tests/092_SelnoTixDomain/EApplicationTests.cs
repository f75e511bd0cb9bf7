using System;
using ASConfiguration;
using SelnoTix.Domain.ASInterfaces.ApplicationInterface;
using SelnoTix.Domain.ManagerFactory;
using SelnoTix.Domain.ManagerRepository;
using Xunit;

namespace SelnoTix.Tests.ApplicationStart
{
    // The application is static; the tests that start it with the registry's settings share this collection.
    [Collection("Test collection for SelnoTix.Tests.ConfigurationsFoundation.RegistrySettingsTests")]
    public class EApplicationTests
    {
        // The start every program runs first: the factory goes into the one generic repository,
        // which the application hands out statically and as IASApplication.
        [Fact]
        public void StartApplicationKeepsOneRepositoryPerFactory()
        {
            Assert.Throws<ArgumentNullException>(() => EApplication.StartApplication(null));

            EApplication.StartApplication(MManagerFactory.Instance);
            var generic = Assert.IsType<MGenericManagersRepository>(EApplication.GenericInstance);
            IASApplication application = EApplication.Instance;
            Assert.Same(generic, application.GenericManagerRepository);

            // Started again by a module with the same factory: the running managers stay.
            EApplication.StartApplication(MManagerFactory.Instance);
            Assert.Same(generic, EApplication.GenericInstance);

            // Another factory starts anew.
            EApplication.StartApplication(new MManagerFactory());
            Assert.NotSame(generic, EApplication.GenericInstance);
            EApplication.StartApplication(MManagerFactory.Instance);
        }
    }
}
