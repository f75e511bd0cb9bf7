/*
 * Shared read contract that lets the navaid view items be shown in one list. Each shown subclass
 * wraps a single entity and returns empty strings, 0 or null when that entity is null.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace NavigationDatabaseEditor.ViewModel.Navaids
{
    public abstract class NavaidViewItemBaseClass
    {
        public abstract ISphericalCoordinate Position { get; }

        public abstract string Identifier { get; }

        public abstract string Name { get; }

        public abstract string FIR { get; }

        public abstract string UIR { get; }

        public abstract string ICAO { get; }

        public abstract int Id { get; }

        public abstract int PointId { get; }

        public abstract double MagneticVariation { get; }

        public abstract string Frequency { get; }

        /// <summary>
        /// Settable, but a terminal point item always reads true and ignores any value set.
        /// </summary>
        public abstract bool IsTerminalPoint { get; set; }

        public abstract IPoint Point { get; }
        
    }
}
