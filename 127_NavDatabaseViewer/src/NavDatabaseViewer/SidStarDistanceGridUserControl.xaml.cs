/*
 * One row of SID/STAR distances: the route name, the path distance, the provider's additional
 * distance and their sum.
 */
namespace NavDatabaseViewer
{
    public class SidStarDistanceViewItem
    {
        #region Public Properties
        public string Identifier { get; set; }
        public double Distance { get; set; } 
        public double AdditionalDistance { get; set; }
        public double TotalDistance { get { return Distance + AdditionalDistance; } }
        #endregion
    }
}
