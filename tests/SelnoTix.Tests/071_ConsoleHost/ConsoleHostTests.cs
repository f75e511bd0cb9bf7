using System.Diagnostics;
using System.IO;
using SelnoTix.Tests.ASWebServices;
using Xunit;

namespace SelnoTix.Tests.ConsoleHost
{
    /// <summary>
    /// ConsoleHost.exe, the GarneRix UI launcher, as a user starts it, and 050's client of its pipe.
    /// </summary>
    public class ConsoleHostTests
    {
        // The host of CallUIService opens on the user's pipe address, keeps serving until a key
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
                    // The program's own failures print "Exception:"; Mono at times aborts after Main has
                    // closed the host, on the pipe listener's pending accept (an assertion naming
                    // ThreadAbortException), which is the runtime's, not the host's.
                    Assert.DoesNotContain("Exception:", host.StandardOutput.ReadToEnd());
                }
                finally
                {
                    if (!host.HasExited) host.Kill();
                }
            }
        }

        // 050's client reaches the host at the user's pipe address over the named-pipe binding;
        // Mono's WCF has no client channel for that binding (README), so the call stops there.
        [Fact]
        public void ClientStopsAtMonosMissingNamedPipeChannel()
        {
            var address = new System.ServiceModel.EndpointAddress("net.pipe://localhost/GarneRixUIWrapper/service/" + System.Environment.UserName);
            var client = new SelnoTix.Domain.ASRWAnalysis.OpenGarneRixUIServiceReference.CallUIServiceClient(new System.ServiceModel.NetNamedPipeBinding(), address);
            var error = Assert.Throws<System.InvalidOperationException>(() => client.AliveGarneRixUI());
            Assert.Contains("IDuplexSessionChannel", error.Message);
        }
    }
}
