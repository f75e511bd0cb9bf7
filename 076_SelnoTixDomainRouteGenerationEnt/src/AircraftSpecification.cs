/*
 * Base for four ways of naming an aircraft: by tail number, by ICAO ident, by an embedded
 * Aircraft, or by type configuration. All four are registered through KnownType for DataContract
 * serialization.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    [KnownType(typeof(TailnumberAircraftSpecification))]
    [KnownType(typeof(ICAOIdentAircraftSpecification))]
    [KnownType(typeof(EmbeddedAircraftSpecification))]
    [KnownType(typeof(AircraftTypeConfigurationSpecification))]

    public class AircraftSpecification : EntityBase
    {
    }
}
