using System;
using SelnoTix.UIInfrastructure.Perspectives;
using Xunit;

namespace SelnoTix.Tests.Infrastructure
{
    public class PerspectiveTests
    {
        [Fact]
        public void PreferredPerspectiveFollowsTheScreenSize()
        {
            string module = "Module" + Guid.NewGuid().ToString("N");
            var manager = ASPerspectiveManager.Instance;
            var plain = new ASPerspective(module, "Plain");
            var fullHd = new ASScreenSizeDepedentPerspective(module, "FullHD", 1920, 1080);
            var wide = new ASScreenSizeDepedentPerspective(module, "Wide", 1600, 900);
            var square = new ASScreenSizeDepedentPerspective(module, "Square", 1280, 1024);
            manager.RegisterPerspective(plain);
            manager.RegisterPerspective(fullHd);
            manager.RegisterPerspective(wide);
            manager.RegisterPerspective(square);

            // The exact design size wins; module names ignore case.
            Assert.Same(fullHd, manager.GetPreferedPerspective(module.ToUpper(), 1920, 1080));
            // 2560x1440 has the aspect of both 16:9 designs; the closer size is taken.
            Assert.Same(fullHd, manager.GetPreferedPerspective(module, 2560, 1440));
            // 1400x1050 (4:3) is within 0.2 of the 5:4 design only.
            Assert.Same(square, manager.GetPreferedPerspective(module, 1400, 1050));
            // A 32:9 screen fits no aspect: the closest size of any design.
            Assert.Same(fullHd, manager.GetPreferedPerspective(module, 3840, 1080));
            Assert.Null(manager.GetPreferedPerspective("Unknown" + module, 1920, 1080));

            Assert.Throws<Exception>(() => manager.RegisterPerspective(new ASPerspective(module, "Wide")));
            Assert.Same(wide, manager.GetPerspective(module, "Wide"));
        }
    }
}
