/*
 * Hands out one shared lookup per connection string and loads its FIR areas lazily.
 * GetInstanceLocalDB finds or creates the instance under a lock on the static dictionary. The
 * first GetAllAreas call reads the airspaces, keeps the ones not typed UIR as FIRArea objects and
 * caches that list, which every later call returns.
 */
using System.Collections.Generic;
using System.Linq;
using Microsoft.SqlServer.Types;
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Foundation;
using SelnoTix.Utility.GeoTools;

namespace SelnoTix.Utility.AirspaceLookup
{
    /// <summary>
    /// The FIR areas of one NAV2 database (its Airspace table, read by the navigation database's
    /// SqlReader), loaded once per connection string. UIRs are left out, since they lie over FIRs.
    /// </summary>
    public class FIRLookup
    {
        /// <summary>
        /// Keyed by the exact string under the dictionary's default ordinal comparison, so two
        /// connection strings that differ only in case or spacing get separate instances and
        /// separate database loads.
        /// </summary>
        private static readonly Dictionary<string, FIRLookup> instances = new Dictionary<string, FIRLookup>();
        private readonly string connectionString;
        private IList<IArea> areas;

        private FIRLookup(string connectionString)
        {
            this.connectionString = connectionString;
        }

        public static FIRLookup GetInstanceLocalDB(string connectionString)
        {
            lock (instances)
            {
                if (!instances.TryGetValue(connectionString, out var lookup))
                {
                    lookup = new FIRLookup(connectionString);
                    instances.Add(connectionString, lookup);
                }
                return lookup;
            }
        }

        public IList<IArea> GetAllAreas()
        {
            // The lock makes concurrent first callers wait for a single load. If the read throws,
            // areas stays null and the next call tries again.
            lock (this)
            {
                if (areas == null)
                {
                    var reader = new SqlReader(connectionString);
                    reader.ImportFirUirAirspaces();
                    areas = reader.FirUirAirspaces.Values.OfType<EFirUir>()
                        .Where(x => x.Type != FirUirType.UIR)
                        .Select(x => (IArea)new FIRArea(x.AirspaceIdentifier, x.Name, x.Shape))
                        .ToList();
                }
                return areas;
            }
        }

        private class FIRArea : IArea, IAreaInfo
        {
            public FIRArea(string code, string name, SqlGeography geo)
            {
                Code = code;
                Name = name;
                Geo = geo;
            }

            /// <summary>
            /// The area serves as its own info object, which is why FIRArea implements both
            /// interfaces.
            /// </summary>
            public IAreaInfo Info => this;

            public SqlGeography Geo { get; private set; }

            public string Name { get; private set; }

            public string Code { get; private set; }
        }
    }
}
