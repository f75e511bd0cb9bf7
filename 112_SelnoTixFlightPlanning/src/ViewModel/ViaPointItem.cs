/*
 * Wraps a navigation point and renders it as display text made of its identifier, ICAO code and
 * degrees-and-minutes latitude.
 */
using SelnoTix.NavigationDatabase.Interfaces;
using SelnoTix.Utility.ASGeometry;

namespace SelnoTix.FlightPlanning.ViewModel
{
    public class ViaPointItem
    {
        public IPoint Point { get; set; }

        public override string ToString()
        {
            // A missing identifier or ICAO code prints as "?", so the label keeps its shape.
            string identifier = this.Point.Identifier ?? "?";
            string icao = this.Point.ICAO ?? "?";
            string latitude = this.Point.Position.ToGradString(SelnoTix.Utility.ASGeometry.Coordinates.GradientFormat.DegreesAndMinutes, "F2") ?? "";
            string longitude = this.Point.Position.ToGradString(SelnoTix.Utility.ASGeometry.Coordinates.GradientFormat.DegreesAndMinutes, "F3");
            return $"{identifier}({icao}) - {latitude}";
        }
    }
}
