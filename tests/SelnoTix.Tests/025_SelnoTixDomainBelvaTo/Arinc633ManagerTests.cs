/*
 * Writes a minimal FlightPlan with the ARINC 633 serializer, then makes two broken copies by plain
 * string replacement and checks that the manager's schema validation accepts the written plan and
 * refuses each copy.
 */
using System;
using System.Text;
using SelnoTix.Domain.BelvaTo;
using SelnoTix.Utility.TormeLix;
using Xunit;

namespace SelnoTix.Tests.Arinc633
{
    public class Arinc633ManagerTests
    {
        // The manager checks a plan against the ARINC 633 schema; an attribute the schema does not know, or a value
        // not of its type, fails it.
        [Fact]
        public void ValidateFlightPlanAcceptsAWrittenPlanAndRefusesAnUnknownElement()
        {
            var plan = new FlightPlan
            {
                flightPlanId = "FP1",
                M633Header = new M633Header { versionNumber = "2", timestamp = new DateTime(2026, 5, 1, 6, 0, 0, DateTimeKind.Utc) },
            };
            string xml = XmlSerialization.ObjectToXml(plan, Encoding.UTF8, MArinc633Adapter.Arinc633NameSpace);
            // The NotEqual checks below make sure each replacement actually matched something.
            // Without them, a copy that equals the valid plan would pass as valid and leave the
            // refusal untested.
            string unknownAttribute = xml.Replace("flightPlanId=", "notInSchema=\"1\" flightPlanId=");
            // The replacement relies on the UTC timestamp being written exactly as
            // 2026-05-01T06:00:00Z. If it is written any other way, this copy stays unchanged.
            string badTimestamp = xml.Replace("2026-05-01T06:00:00Z", "tomorrow");

            Assert.True(MArinc633Manager.Instance.ValidateFlightPlan(xml));
            Assert.NotEqual(xml, unknownAttribute);
            Assert.False(MArinc633Manager.Instance.ValidateFlightPlan(unknownAttribute));
            Assert.NotEqual(xml, badTimestamp);
            Assert.False(MArinc633Manager.Instance.ValidateFlightPlan(badTimestamp));
            Assert.Equal("FlightPlan.xsd", MArinc633Manager.Instance.Arinc633SchemaFileName);
        }
    }
}
