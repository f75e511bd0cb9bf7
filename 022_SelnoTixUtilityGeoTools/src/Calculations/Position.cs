namespace SelnoTix.Geography.Calculations
{
    /// <summary>
    /// A point on the earth in degrees: latitude north positive, longitude east positive.
    /// </summary>
    public interface IPosition
    {
        double Latitude { get; }
        double Longitude { get; }
    }

    public class Position : IPosition
    {
        public double Latitude { get; set; }
        public double Longitude { get; set; }
    }
}
