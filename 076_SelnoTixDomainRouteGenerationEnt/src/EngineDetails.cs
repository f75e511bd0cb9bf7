/*
 * Engine name, engine type and engine count; NumberOfEngines is an unchecked int that starts at
 * zero.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public class EngineDetails : EntityBase
    {
        public string EngineName { get; set; }
        public AircraftEngineType EngineType { get; set; }
        public int NumberOfEngines { get; set; }
    }
}
