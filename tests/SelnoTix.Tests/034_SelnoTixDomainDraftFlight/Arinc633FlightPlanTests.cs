using System.IO;
using System.Xml.Linq;
using System.Xml.Schema;
using SelnoTix.Domain.DraftFlight;
using SelnoTix.Domain.ServiceInterfaces.Entity;
using SelnoTix.Tests.DomainASFlight;
using SelnoTix.Tests.DomainASLocation;
using Xunit;

namespace SelnoTix.Tests.DraftFlight
{
    [Collection(Installation.Collection)]
    public class Arinc633FlightPlanTests
    {
        // A calculated flight is written as an ARINC 633 flight plan (025), valid by the schema that the programs
        // ship in their folder "PPS"; the schema is then copied beside it from the running program's folder, which is
        // the SDK's test host here, so the copy fails after the plan is written. Without a flight log nothing is written.
        [Fact]
        public void ACalculatedFlightIsSavedAsAnArinc633FlightPlan()
        {
            using (var installed = new InstalledFlight())
            {
                string file = Path.Combine(installed.AccountPath, "SKY123.xml");
                Assert.Equal(ESaveCommandReturnType.FlightLogNull, new MSaveArinc633FlightPlanCommand(null, file, DraftFlightStatus.Ready, "").Execute());
                Assert.False(File.Exists(file));

                var command = new MSaveArinc633FlightPlanCommand(CalculatedFlight.Calculate(installed), file, DraftFlightStatus.Ready, "note");
                Assert.ThrowsAny<IOException>(() => command.Execute());
                var plan = XElement.Parse(File.ReadAllText(file));
                Assert.Equal("SKY123", plan.Element(plan.Name.Namespace + "FlightInfo").Attribute("aTCCallsign").Value);
                Assert.False(File.Exists(Path.Combine(installed.AccountPath, "FlightPlan.xsd")));
                var schemas = new XmlSchemaSet();
                schemas.Add(null, Path.Combine(Path.GetDirectoryName(typeof(Arinc633FlightPlanTests).Assembly.Location), "PPS", "FlightPlan.xsd"));
                XDocument.Load(file).Validate(schemas, (o, e) => Assert.Fail(e.Message));
            }
        }
    }
}
