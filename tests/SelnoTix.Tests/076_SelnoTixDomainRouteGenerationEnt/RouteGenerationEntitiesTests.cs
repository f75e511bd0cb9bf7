/*
 * Sends a RouteRequest through a DataContractSerializer write and read and checks that the nested
 * route specification comes back intact. This includes a member whose value is a subclass of its
 * declared type.
 */
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using SelnoTix.Domain.RouteGeneration.Entities;
using Xunit;

namespace SelnoTix.Tests.RouteGenerationEntities
{
    // The entities travel to and from the route-generation service with DataContractSerializer;
    // members typed as a base class rely on the KnownType lists of that base.
    public class RouteGenerationEntitiesTests
    {
        static T RoundTrip<T>(T value)
        {
            var serializer = new DataContractSerializer(typeof(T));
            var stream = new MemoryStream();
            serializer.WriteObject(stream, value);
            // WriteObject leaves the stream at its end; without rewinding, ReadObject would find
            // nothing to read.
            stream.Position = 0;
            return (T)serializer.ReadObject(stream);
        }

        static Length Nm(double v) => new Length { Unit = LengthUnit.NauticalMile, Value = v };

        [Fact]
        public void RouteRequestTravelsWithItsSpecification()
        {
            var request = RoundTrip(new RouteRequest
            {
                AutoValidate = true,
                RouteSpecification = new RouteSpecification
                {
                    AircraftDefinition = new TailnumberAircraftSpecification { Tailnumber = "D-ABCD" },
                    FromAirport = new Airport { ICAOCode = "EDDF" },
                    ToAirport = new Airport { ICAOCode = "LOWW" },
                    ViaPoints = new[] { new RouteNodeIdentifier { Identifier = "RID" } },
                    FlightRule = ATCFlightRule.IFR,
                    NumberOfRoutes = 3,
                },
            });

            var spec = request.RouteSpecification;
            Assert.True(request.AutoValidate);
            // IsType requires the exact subtype, so this fails if the tail-number specification
            // came back as its base or as another known type.
            Assert.Equal("D-ABCD", Assert.IsType<TailnumberAircraftSpecification>(spec.AircraftDefinition).Tailnumber);
            Assert.Equal("LOWW", spec.ToAirport.ICAOCode);
            Assert.Equal("RID", spec.ViaPoints.Single().Identifier);
            Assert.Equal(ATCFlightRule.IFR, spec.FlightRule);
        }
    }
}
