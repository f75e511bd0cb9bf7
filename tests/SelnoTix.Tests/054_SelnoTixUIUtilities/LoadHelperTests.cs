/*
 * Exercises the static load helper, whose loads are keyed by name and module id in a shared
 * singleton; fresh Guids keep this test apart from loads of other tests.
 */
using System;
using System.Linq;
using SelnoTix.UIUtilities.ASMultiProgressBar;
using Xunit;

namespace SelnoTix.Tests.UIUtilities
{
    public class LoadHelperTests
    {
        [Fact]
        public void NamedLoadsRunPerModuleUntilEndedOrAborted()
        {
            var flight = Guid.NewGuid();
            var other = Guid.NewGuid();

            Assert.True(ASLoadHelper.StartManualIndeterminateLoad("calc", "Calculating", flight));
            // A second start with the same name and module is refused, while the same name under
            // another module is not.
            Assert.False(ASLoadHelper.StartManualIndeterminateLoad("calc", "Calculating", flight));
            Assert.True(ASLoadHelper.StartManualIndeterminateLoad("calc", "Calculating", other));
            ASLoadHelper.StartManualDeterminateLoad("pdf", "Writing PDF", flight);

            Assert.True(ASLoadHelper.LoadEnded("calc", flight));
            // Ending a load is reported only once.
            Assert.False(ASLoadHelper.LoadEnded("calc", flight));
            Assert.True(ASLoadHelper.Instance.HasLoadName("calc", other));

            // Aborting removes every load of that module, the PDF load included, and leaves the
            // other module's load.
            ASLoadHelper.AbortAllCalculationsFromModule(flight);
            Assert.False(ASLoadHelper.Instance.Items.Any(i => i.ModuleId == flight));
            Assert.True(ASLoadHelper.LoadEnded("calc", other));
        }
    }
}
