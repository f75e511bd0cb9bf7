/*
 * Runs the scheduler service under mono-service with a one-second interval and a shell helper. It
 * checks that the helper is started again after each exit, and that a TERM signal stops the
 * service, which then writes its stop command into the stop file. The helper adds a line to
 * runs.txt on each run and touches job_stopped.stop once the stop file exists. Two further tests
 * check constructor and start-up failures and the password conversion, reaching members through
 * reflection. Each test gets its own temporary folder, made in the constructor and deleted in
 * Dispose.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Threading;
using SelnoTix.Utility.ASServiceScheduler;
using Xunit;

namespace SelnoTix.Tests.ServiceScheduler
{
    public class ServiceSchedulerTests : IDisposable
    {
        readonly string m_Dir = Path.Combine(Path.GetTempPath(), "sched-" + Guid.NewGuid().ToString("N"));

        public ServiceSchedulerTests() { Directory.CreateDirectory(m_Dir); }
        public void Dispose() { Directory.Delete(m_Dir, true); }

        /// <summary>
        /// Fails the test if the process has not exited within 20 seconds.
        /// </summary>
        static void Run(string file, string args)
        {
            using (var p = Process.Start(new ProcessStartInfo(file, args) { UseShellExecute = false }))
                Assert.True(p.WaitForExit(20000));
        }

        static bool WaitFor(Func<bool> condition)
        {
            // Polls every 100 ms up to 600 times, about a minute, and then checks once more, so
            // the result reflects the final state.
            for (int i = 0; i < 600 && !condition(); i++) Thread.Sleep(100);
            return condition();
        }

        [Fact]
        public void ServiceRerunsItsHelperAfterEachExitAndStopsItThroughTheStopFile()
        {
            // the service exe with its own config (1 s interval), its libraries found beside the test assembly
            var bin = Path.GetDirectoryName(typeof(ServiceSchedulerTests).Assembly.Location);
            var exe = Path.Combine(m_Dir, "SelnoTixUtilityASServiceSchedule.exe");
            // The exe is copied so that the .config written beside it is the one it reads;
            // MONO_PATH below lets it find its libraries.
            File.Copy(Path.Combine(bin, "SelnoTixUtilityASServiceSchedule.exe"), exe);
            File.WriteAllText(exe + ".config", "<configuration><appSettings><add key=\"IntervalSeconds\" value=\"1\"/></appSettings></configuration>");
            var runs = Path.Combine(m_Dir, "runs.txt");
            var stop = Path.Combine(m_Dir, "job.stop");
            var helper = Path.Combine(m_Dir, "helper.sh");
            // The helper exits with 0 at once, so more lines in runs.txt can only come from the
            // scheduler starting it again.
            File.WriteAllText(helper, "#!/bin/sh\necho run >> '" + runs + "'\n[ -f '" + stop + "' ] && touch '" + Path.Combine(m_Dir, "job_stopped.stop") + "'\nexit 0\n");
            Run("chmod", "+x \"" + helper + "\"");
            var lockFile = Path.Combine(m_Dir, "service.lock");
            // The -l option names the lock file, from which the process id is read later; -d sets
            // the working folder. After the exe come the service name, the helper and the stop
            // file.
            var psi = new ProcessStartInfo("mono-service", string.Format("--debug \"-l:{0}\" \"-d:{1}\" \"{2}\" Sched \"{3}\" \"{4}\"", lockFile, m_Dir, exe, helper, stop))
            {
                UseShellExecute = false
            };
            psi.EnvironmentVariables["MONO_PATH"] = bin;

            using (var service = Process.Start(psi))
            {
                try
                {
                    // Three lines mean the helper was started at least twice after it exited.
                    Assert.True(WaitFor(() => File.Exists(runs) && File.ReadAllLines(runs).Length >= 3), "helper was not started again after it exited");
                    // The TERM signal goes to the process id that was written into the lock file.
                    Run("sh", "-c \"kill -TERM " + File.ReadAllText(lockFile).Trim() + "\"");
                    Assert.True(service.WaitForExit(60000), "service did not stop");
                }
                finally
                {
                    // The process is killed only if it is still running, so a failed wait does not
                    // leave the service behind.
                    if (!service.HasExited) service.Kill();
                }
            }
            Assert.Equal("Stop Sched", File.ReadAllText(stop).Trim());
        }

        [Fact]
        public void SchedulerNeedsAnExistingHelperAndAnInterval()
        {
            // The constructor refuses a helper path that does not exist.
            Assert.Throws<ApplicationException>(() => new ASServiceScheduler("Sched", Path.Combine(m_Dir, "missing.exe")));

            // without IntervalSeconds in the configuration the start fails instead of running the helper
            object scheduler = new ASServiceScheduler("Sched", "/bin/true");
            var onStart = typeof(ASServiceScheduler).GetMethod("OnStart", BindingFlags.NonPublic | BindingFlags.Instance);
            // Invoke wraps the thrown exception, so the ApplicationException is found as the inner
            // exception.
            var ex = Assert.Throws<TargetInvocationException>(() => onStart.Invoke(scheduler, new object[] { new string[0] }));
            Assert.IsType<ApplicationException>(ex.InnerException);
        }

        [Fact]
        public void PasswordBecomesSecureString()
        {
            // called through reflection: the test project has no System.ServiceProcess reference for the base class
            object scheduler = new ASServiceScheduler("Sched", "/bin/true");
            // The SecureString's length is the six characters of the input.
            var secure = (System.Security.SecureString)typeof(ASServiceScheduler).GetMethod("convertToSecureString").Invoke(scheduler, new object[] { "s3cret" });
            Assert.Equal(6, secure.Length);
        }
    }
}
