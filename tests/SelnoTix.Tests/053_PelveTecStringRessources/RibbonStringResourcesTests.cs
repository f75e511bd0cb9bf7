/*
 * Sets the resource class to a German culture and expects the neutral English ribbon text. It
 * resets the shared static Culture to null afterwards, so later tests see the default culture.
 */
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
