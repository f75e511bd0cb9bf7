/*
 * Checks that a configuration envelope keeps its id, time stamp and specificity through a
 * Newtonsoft JSON round trip.
 */
using System;
using System.Linq;
using Newtonsoft.Json;
using SelnoTix.Configuration.Contracts;
using SelnoTix.Configuration.Contracts.Airport.Suitability;
using SelnoTix.Configuration.Contracts.AirportWatch.UiSettings;
using SelnoTix.Configuration.Contracts.FlightWatch.UiSettings;
using SelnoTix.Configuration.Contracts.PPS;
using SelnoTix.Configuration.Contracts.PPS.ScheduledFlightPlanning;
using SelnoTix.Configuration.Contracts.Sample;
using Xunit;

namespace SelnoTix.Tests.ConfigurationContracts
{
    public class ConfigurationContractsTests
    {
        /// <summary>
        /// Serializes the value to a JSON string and reads it back as a new T, so the asserts see
        /// only what survived serialization.
        /// </summary>
        static T RoundTrip<T>(T value) => JsonConvert.DeserializeObject<T>(JsonConvert.SerializeObject(value));

        [Fact]
        public void EnvelopeKeepsIdTimeAndScopeThroughJson()
        {
            var id = Guid.NewGuid();
            var back = RoundTrip(new ConfigurationEnvelope<UpdatedSinceContract>
            {
                Id = id, TimeStamp = new DateTime(2024, 3, 15, 7, 30, 0, DateTimeKind.Utc),
                Specificity = ConfigurationSpecificity.Customer, Configuration = new UpdatedSinceContract { ContractName = "x" }
            });
            Assert.Equal(id, back.Id);
            // DateTime equality compares ticks and ignores Kind, so only the clock value is
            // checked here, whatever Kind comes back.
            Assert.Equal(new DateTime(2024, 3, 15, 7, 30, 0), back.TimeStamp);
            Assert.Equal("Customer", back.Specificity.Value);
            // Passes only if two reads of User give different objects, which is why Specificity
            // above is compared by its Value string and not by reference.
            Assert.NotSame(ConfigurationSpecificity.User, ConfigurationSpecificity.User);
        }
    }
}
