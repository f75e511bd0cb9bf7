/*
 * Base certification type. KnownType lets DataContract serialization accept an ETOPSCertification
 * where this type is declared.
 */
using System.Runtime.Serialization;

namespace SelnoTix.Domain.RouteGeneration.Entities
{
    [KnownType(typeof(ETOPSCertification))]
    public class AircraftCertification: EntityBase
    {
    }
}
