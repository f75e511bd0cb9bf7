namespace SelnoTix.Controller.FlightDataController
{
    /// <summary>
    /// Columns of the comma-separated flight data reference file (autodisp.csv).
    /// </summary>
    public static class FlightDataRefHelper
    {
        public enum Attribute
        {
            Disp1
        }
    }
}
