/*
 * Checks that MFileChangedDataReloadStrategy raises DataChanged within twenty seconds after its
 * watched file is appended to. The test uses a fresh temporary folder and deletes it at the end.
 */
using System;
using System.IO;
using System.Threading;
using SelnoTix.Domain.DataReloadStrategies;
using SelnoTix.Utility.ASIoUtility;
using Xunit;

namespace SelnoTix.Tests.DomainPlumbing
{
    public class DataReloadStrategyTests
    {
        // A change to the watched file raises DataChanged once the file can be opened.
        [Fact]
        public void ChangedFileRaisesDataChanged()
        {
            string folder = Path.Combine(Path.GetTempPath(), "p092-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            string file = Path.Combine(folder, "taxi.csv");
            File.WriteAllText(file, "EHAM;10\n");
            // The using block disposes the strategy before the folder is deleted.
            using (var changed = new ManualResetEventSlim())
            using (var strategy = new MFileChangedDataReloadStrategy(new ASFileName(file)))
            {
                // The handler is subscribed before the append, so the change cannot be missed.
                strategy.DataChanged += (s, e) => changed.Set();
                File.AppendAllText(file, "EDDF;12\n");
                Assert.True(changed.Wait(TimeSpan.FromSeconds(20)));
            }
            Directory.Delete(folder, true);
        }
    }
}
