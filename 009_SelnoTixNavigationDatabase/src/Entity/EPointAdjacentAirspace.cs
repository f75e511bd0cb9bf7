/*
 * Links one point to a list of airspaces; each new instance takes its Id from a shared static
 * counter that starts at 0 and increments.
 */
using System.Collections.Generic;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.NavigationDatabase.Entity
{
    public class EPointAdjacentAirspace
    {
        private static int idCounter;

        public EPointAdjacentAirspace()
        {
            this.Airspaces = new List<EAirspace>();
            this.Id = idCounter++;
        }

        public int Id { get; set; }
        public IPoint Point { get; set; }
        public List<EAirspace> Airspaces { get; set; }
    }
}
