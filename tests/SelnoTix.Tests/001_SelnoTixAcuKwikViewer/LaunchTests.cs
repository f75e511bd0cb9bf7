/*
 * Checks that the viewer's module specification can execute in a fresh installation and stops
 * being executable once the application-wide offline flag is set.
 */
using ASConfiguration;
using SelnoTix.AcuKwikViewer;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.AcuKwikViewer
{
    [Collection(Installation.Collection)]
    public class LaunchTests
    {
        // The ribbon's AC-U-KWIK button is off while the application runs offline.
        [Fact]
        public void TheViewerCannotStartOffline()
        {
            using (new Installation())
            {
                var specification = new AcuKwikViewerModuleSpecification();
                Assert.True(specification.CanExecute);
                // The flag is set on the shared application instance, not on the specification,
                // which reads it again on each CanExecute query.
                EApplication.GenericInstance.ApplicationSettings.OfflineModeEnabled = true;
                Assert.False(specification.CanExecute);
            }
        }
    }
}
