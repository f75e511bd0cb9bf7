using System.Collections.Generic;

namespace SelnoTix.NavigationDatabase.Entity
{
    /// <summary>
    /// A DCT segment type (track type) with its category and the FIRs it applies to.
    /// </summary>
    public class DCTSegmentType
    {
        public int TypeId { get; set; }
        public string TypeName { get; set; }
        public string Description { get; set; }
        public DCTSegmentCategory Category { get; set; }
        public List<string> FIRList { get; set; } = new List<string>();
    }

    /// <summary>
    /// A category of DCT segment types (e.g. airport, FIR, VOR or area segments).
    /// </summary>
    public class DCTSegmentCategory
    {
        public int CategoryId { get; set; }
        public string CategoryName { get; set; }
    }
}
