/*
 * Holds one airport's ICAO code, IATA code and name, and renders the airport as text by its ICAO
 * code alone.
 */
using SelnoTix.Domain.ASInterfaces.EntityInterfaces;

namespace SelnoTix.Domain.EtopsAreas.Entity
{
    public class EEtopsAirport : IEEtopsAirport
    {
        public string ICAO { get; set; }
        public string IATA { get; set; }
        public string Name { get; set; }

        public override string ToString()
        {
            return this.ICAO;
        }
    }
}
