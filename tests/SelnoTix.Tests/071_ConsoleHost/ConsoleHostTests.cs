using System.Diagnostics;
using System.IO;
using SelnoTix.Tests.ASWebServices;
using Xunit;

namespace SelnoTix.Tests.ConsoleHost
{
    /// <summary>
    /// ConsoleHost.exe, the GarneRix UI launcher, as a user starts it. (J2, a client on the pipe, is
    /// not run: Mono has no client channel for the named-pipe binding.)
    /// </summary>
    public class ConsoleHostTests
    {
        // J1: the host of CallUIService opens on the user's pipe address, keeps serving until a key
        // is pressed, and then closes and ends.
        [Fact]
        public void HostRunsUntilAKeyIsPressed()
        {
            string exe = Path.Combine(StandIn.RepoRoot, "071_ConsoleHost", "src", "bin", "Debug", "net48", "ConsoleHost.exe");
            // on a terminal of its own (script), as the key is read from the console
            var psi = new ProcessStartInfo("script", "-qfc \"mono '" + exe + "'\" /dev/null") { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true };
            using (var host = Process.Start(psi))
            {
                try
                {
                    string line;
                    while ((line = host.StandardOutput.ReadLine()) != null && !line.Contains("is running!"))
                        Assert.DoesNotContain("Exception", line);
                    Assert.NotNull(line);
                    Assert.False(host.WaitForExit(2000), "the host ended without a key");

                    host.StandardInput.Write("x");
                    host.StandardInput.Flush();
                    Assert.True(host.WaitForExit(30000), "the host did not stop on a key");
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
