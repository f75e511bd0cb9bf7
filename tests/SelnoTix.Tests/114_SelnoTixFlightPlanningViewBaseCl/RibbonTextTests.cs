/*
 * Checks that two ribbon captions are read from the RibbonStringResources class with their
 * expected English text.
 */
using SelnoTix.FlightPlanningViewBaseClasses;
using Xunit;

namespace SelnoTix.Tests.FlightPlanningViewBaseClasses
{
    public class RibbonTextTests
    {
        [Fact]
        public void RibbonCaptionsComeFromTheResources()
        {
            Assert.Equal("ICAO", RibbonStringResources.Ribbon_DispatchPage_ICAOGroup);
            Assert.Equal("Perspectives", RibbonStringResources.Ribbon_FlightPlanPage_ViewGroup_PerspectivesItem);
        }
    }
}
