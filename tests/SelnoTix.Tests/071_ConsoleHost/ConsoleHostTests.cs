using System.Diagnostics;
using System.IO;
using SelnoTix.Tests.ASWebServices;
using Xunit;

namespace SelnoTix.Tests.ConsoleHost
{
    public class ConsoleHostTests
    {
        // J1: the launcher opens the wrapper service's host on the user's named pipe, says so, and
        // closes it on a key.
        [Fact]
        public void LauncherOpensTheHostAndClosesItOnAKey()
        {
            string exe = Path.Combine(StandIn.RepoRoot, "071_ConsoleHost", "src", "bin", "Debug", "net48", "ConsoleHost.exe");
            var psi = new ProcessStartInfo("mono", "\"" + exe + "\"") { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardInput = true };
            using (var host = Process.Start(psi))
            {
                try
                {
                    Assert.Equal("Initialize service ...", host.StandardOutput.ReadLine());
                    Assert.Equal("The SELNOTIX GarneRix UI launcher service is running!", host.StandardOutput.ReadLine());
                    // a key that arrives before ReadKey waits may be dropped, so it is pressed until the launcher ends
                    for (int i = 0; i < 30 && !host.HasExited; i++)
                    {
                        host.StandardInput.WriteLine("x");
                        host.StandardInput.Flush();
                        host.WaitForExit(1000);
                    }
                    Assert.True(host.HasExited, "the launcher did not stop");
                    Assert.DoesNotContain("Exception", host.StandardOutput.ReadToEnd());
                }
                finally
                {
                    if (!host.HasExited) host.Kill();
                }
            }
        }
    }
}
