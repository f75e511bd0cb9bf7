using System.Threading;
using ASConfiguration;
using ASInterfaces.UserInterfaces;
using SelnoTix.Controller.DataController;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.ControllerDataController
{
    [Collection(Installation.Collection)]
    public class DataControllerTests
    {
        // A controller of the flight or route kind: it loads its data in initialiseData, here held back by a gate.
        private class GatedController : CThreadedDataController
        {
            public static readonly ManualResetEventSlim Gate = new ManualResetEventSlim(true);
            public int Loads;
            public bool After;
            public bool Result = true;

            public GatedController(IUser user, bool atConstruction, bool async) : base(user, atConstruction, async) { }

            protected override void BeforeInitialization() { }

            protected override bool initialiseData()
            {
                Gate.Wait();
                Interlocked.Increment(ref Loads);
                return Result;
            }

            protected override void AfterInitialization() { After = true; }

            public object Aircraft { get { return AircraftManager; } }
        }

        // The controller reaches the managers of its user through the running application, and
        // tells its observers when its initialisation changes.
        [Fact]
        public void ControllerReachesTheUsersManagersAndReportsInitialisation()
        {
            using (var installation = new Installation())
            using (var controller = new GatedController(installation.User, false, false))
            {
                Assert.Same(installation.User, controller.User);
                Assert.Same(EApplication.UserInstance(installation.User).AircraftManager, controller.Aircraft);
                Assert.NotNull(controller.Aircraft);

                int notified = 0;
                controller.SubscribeWithCallBack(args => { notified++; return true; });
                Assert.False(controller.IsInitialised);
                Assert.True(controller.dataAccess());
                Assert.True(controller.IsInitialised);
                Assert.Equal(1, notified);
            }
        }

        // Loading runs on its own thread; readers wait for it, or give up after their timeout.
        [Fact]
        public void BackgroundLoadBlocksReadersUntilDone()
        {
            GatedController.Gate.Reset();
            try
            {
                using (var controller = new GatedController(null, true, true))
                {
                    Assert.True(controller.IsInitialising);
                    Assert.False(controller.dataAccess(50));
                    GatedController.Gate.Set();
                    Assert.True(controller.dataAccess());
                    Assert.True(controller.dataAccess());
                    Assert.True(controller.IsInitialised);
                    Assert.Equal(1, controller.Loads);
                    SpinWait.SpinUntil(() => controller.After, 5000);
                    Assert.True(controller.After);
                }
            }
            finally
            {
                GatedController.Gate.Set();
            }
        }

        // A background load that fails is not reported as loaded data.
        [Fact]
        public void FailedBackgroundLoadIsNotReportedAsInitialised()
        {
            using (var controller = new GatedController(null, false, false) { Result = false })
            {
                Assert.False(controller.dataAccess());
                Assert.False(controller.dataAccess());
            }
        }

        // A synchronous load that fails at construction aborts it.
        [Fact]
        public void FailedSynchronousLoadAtConstructionThrows()
        {
            Assert.Throws<System.TypeInitializationException>(() => new FailingController());
        }

        private class FailingController : GatedController
        {
            public FailingController() : base(null, true, false) { }
            protected override bool invokeInitialisation(bool asyncInitialization = true) { return false; }
            protected override bool initialiseData() { return false; }
        }

        // The accessor hands out its value once the controller's data is there, refuses after
        // Invalidate, and is usable again after SetInstance.
        [Fact]
        public void DelayedAccessorRefusesInvalidatedData()
        {
            using (var controller = new GatedController(null, true, true))
            {
                var accessor = new CDelayedAccessor<string>(controller);
                accessor.Instance = "EDDF";
                Assert.Equal("EDDF", accessor.Instance);
                accessor.Invalidate();
                Assert.True(accessor.IsInvalidated);
                Assert.Throws<CDataControllerException>(() => accessor.Instance);
                Assert.Throws<CDataControllerException>(() => accessor.Instance = "EKCH");
                accessor.SetInstance("EKCH");
                Assert.False(accessor.IsInvalidated);
                Assert.Equal("EKCH", accessor.Instance);
            }
        }
    }
}
