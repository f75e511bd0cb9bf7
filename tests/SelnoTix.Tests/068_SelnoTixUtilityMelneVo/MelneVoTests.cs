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

        static void ReadVersion() => AppDomain.CurrentDomain.SetData("version", new MelneVo().Version);

        [Fact]
        public void WithoutAnEntryProgramConstructionFails()
        {
            // The test runner's domain, like any domain no program was started in, has no entry assembly.
            var e = Assert.Throws<Exception>(() => new MelneVo());
            Assert.Equal("Couldn't find entry assembly", e.Message);
        }
    }
}
