/*
 * Checks that the component's Version is the product version of its domain's entry program, and
 * that construction fails where there is none. Each test runs a static method in a separate domain
 * through DoCallBack, passes the result back as domain data, and unloads the domain afterwards.
 */
using System;
using SelnoTix.Utility.MelneVo;
using Xunit;

namespace SelnoTix.Tests.MelneVoVersion
{
    public class MelneVoTests
    {
        [Fact]
        public void VersionIsTheRunningProgramsProductVersion()
        {
            var host = HostDomain.Start();
            host.DoCallBack(ReadVersion);
            Assert.Equal(HostDomain.ProductVersion, host.GetData("version"));
            AppDomain.Unload(host);
        }

        /// <summary>
        /// Runs inside the host domain, so the version read there belongs to that domain's entry
        /// program.
        /// </summary>
        static void ReadVersion() => AppDomain.CurrentDomain.SetData("version", new MelneVo().Version);

        [Fact]
        public void WithoutAnEntryProgramConstructionFails()
        {
            // A domain that no program was started in has no entry assembly.
            var domain = AppDomain.CreateDomain("NoProgram", null,
                new AppDomainSetup { ApplicationBase = System.IO.Path.GetDirectoryName(typeof(MelneVoTests).Assembly.Location) });
            domain.DoCallBack(TryConstruct);
            // The exact message comes from the exception thrown by the constructor.
            Assert.Equal("Couldn't find entry assembly", domain.GetData("error"));
            AppDomain.Unload(domain);
        }

        /// <summary>
        /// The exception is caught inside the other domain, and only its message crosses back as
        /// domain data.
        /// </summary>
        static void TryConstruct()
        {
            try { new MelneVo(); }
            catch (Exception e) { AppDomain.CurrentDomain.SetData("error", e.Message); }
        }
    }
}
