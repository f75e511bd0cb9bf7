using System.Globalization;
using System.Linq;
using System.Reflection;
using PelveTec.StringRessources;
using Xunit;

namespace SelnoTix.Tests.PelveTecStringRessources
{
    public class RibbonStringResourcesTests
    {
        [Fact]
        public void EveryRibbonCaptionResolves()
        {
            Assert.Equal("New Flight Plan", RibbonStringResources.Ribbon_HomePage_FlightPlanningGroup_NewFlightPlanItem);
            Assert.Equal("ETOPS Areas", RibbonStringResources.Ribbon_DataPage_NavDataGroup_EtopsAreas);

            var missing = typeof(RibbonStringResources).GetProperties(BindingFlags.Public | BindingFlags.Static)
                .Where(p => p.PropertyType == typeof(string) && string.IsNullOrEmpty((string)p.GetValue(null)))
                .Select(p => p.Name).ToList();
            Assert.Empty(missing);
        }

        [Fact]
        public void UserTemplatesHoldTheUserPlaceholder()
        {
            // the shell replaces "<USER>" (any case) in these templates with the account and user name
            var templates = typeof(RibbonStringResources).GetProperties(BindingFlags.Public | BindingFlags.Static)
                .Where(p => p.Name.EndsWith("_User")).Select(p => (string)p.GetValue(null)).ToList();
            Assert.NotEmpty(templates);
            Assert.All(templates, t => Assert.Contains("<USER>", t.ToUpperInvariant()));
        }

        [Fact]
        public void CultureWithoutTranslationFallsBackToTheNeutralTexts()
        {
            RibbonStringResources.Culture = new CultureInfo("de-DE");
            try
            {
                Assert.Equal("Crew Briefing", RibbonStringResources.Ribbon_CrewBriefingPage);
            }
            finally
            {
                RibbonStringResources.Culture = null;
            }
        }
    }
}
