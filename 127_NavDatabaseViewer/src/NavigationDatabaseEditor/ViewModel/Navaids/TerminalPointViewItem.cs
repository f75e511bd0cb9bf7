/*
 * View item for a terminal point. It passes the base-class fields and the point type through from
 * the wrapped entity, using defaults when it is null. It always reports itself as a terminal point
 * and carries a settable related navaid.
 */
using SelnoTix.NavigationDatabase.Entity;
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry.Coordinates;

namespace NavigationDatabaseEditor.ViewModel.Navaids
{
    public class TerminalPointViewItem : NavaidViewItemBaseClass
    {
        public TerminalPointViewItem(ETerminalPoint terminalPoint)
        {
            TerminalPoint = terminalPoint;
        }

        public ETerminalPoint TerminalPoint { get; }

        public override string Identifier => TerminalPoint != null ? TerminalPoint.Identifier : string.Empty;

        public override string UIR => TerminalPoint != null ? TerminalPoint.UIR : string.Empty;

        public override string FIR => TerminalPoint != null ? TerminalPoint.FIR : string.Empty;

        public override ISphericalCoordinate Position => TerminalPoint?.Position;

        public override string ICAO => TerminalPoint != null ? TerminalPoint.ICAO : string.Empty;

        public override int Id => TerminalPoint?.Id ?? 0;

        public override int PointId => TerminalPoint?.PointId ?? 0;

        /// <summary>
        /// Null when the terminal point is null, and also null whenever the entity's own Airport is
        /// null.
        /// </summary>
        public EAirport Airport => TerminalPoint?.Airport;

        public override double MagneticVariation => TerminalPoint?.MagneticVariation ?? 0.0;

        public override string Frequency => TerminalPoint != null ? TerminalPoint.Frequency : string.Empty;

        public override string Name => TerminalPoint != null ? TerminalPoint.Name : string.Empty;

        public string PointType => TerminalPoint != null ? TerminalPoint.PointType : string.Empty;

        /// <summary>
        /// Always true; any value written is thrown away, so callers cannot clear this flag.
        /// </summary>
        public override bool IsTerminalPoint { get => true; set { } }

        public override IPoint Point => TerminalPoint;

        /// <summary>
        /// Not set by this class; it stays null until some caller assigns it.
        /// </summary>
        public IPoint Navaid { get; set; }
    }
}
