using Microsoft.SqlServer.Types;
using SelnoTix.NavigationDatabase.Interfaces;

namespace SelnoTix.NavigationDatabase.Entity
{
    /// <summary>
    /// An airspace (FIR/UIR or restricted area) with its level band in flight levels, its AFTN
    /// address and its shape; the smaller and buffered shapes are the outline shrunk and grown.
    /// Callers look it up by its four-letter identifier (Id) or by the two-letter prefix shared
    /// by a country's FIRs (FIRId). The table's numeric id keys the reader's dictionaries.
    /// </summary>
    public class EAirspace : IEAirspace
    {
        public EAirspace(string identifier, string name, string upperLimit, string lowerLimit, string address, SqlGeography shape)
        {
            AirspaceIdentifier = identifier;
            Name = name;
            // The limits are flight levels as text; text that does not parse reads as 0.
            int.TryParse(upperLimit, out var upper);
            int.TryParse(lowerLimit, out var lower);
            UpperLimit = upper;
            LowerLimit = lower;
            Address = address;
            Shape = shape;
        }

        public EAirspace(int id, string identifier, string name, int upperLimit, int lowerLimit, string address, SqlGeography shape, SqlGeography smallerShape, SqlGeography bufferedShape)
        {
            AirspaceIdentifier = identifier;
            Name = name;
            UpperLimit = upperLimit;
            LowerLimit = lowerLimit;
            Address = address;
            Shape = shape;
            SmallerShape = smallerShape;
            BufferedShape = bufferedShape;
        }

        public string Id => AirspaceIdentifier;
        public string FIRId => AirspaceIdentifier != null && AirspaceIdentifier.Length > 2 ? AirspaceIdentifier.Substring(0, 2) : AirspaceIdentifier;
        public string AirspaceIdentifier { get; set; }
        public string Name { get; set; }
        public int UpperLimit { get; set; }
        public int LowerLimit { get; set; }
        public string Address { get; set; }
        public SqlGeography Shape { get; set; }
        public SqlGeography SmallerShape { get; set; }
        public SqlGeography BufferedShape { get; set; }
    }
}
