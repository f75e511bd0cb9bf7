/*
 * Declares the Icao code string as one part of the partial Airport entity.
 */
namespace SelnoTix.Domain.RouteGeneration.Entities
{
    public partial class Airport : EntityBase
    {
        public string Icao { get; set; }
    }
}
