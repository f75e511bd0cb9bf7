using System;

namespace SelnoTix.FlightPlanning.Layout.DataModel
{
    /// <summary>
    /// Basic layout data access and handling.
    /// </summary>
    public interface ILayout
    {
        /// <summary>
        /// Name is the unique key for lookup and removal.
        /// </summary>
        string Name { get; }
        string FilePath { get; }
        string Content { get; }
        bool IsReadOnly { get; set; }
        /// <summary>
        /// Updated when a layout is activated; storage keeps it through UpdateLayoutActivationTime.
        /// </summary>
        DateTime LatestActivation { get; set; }
        string Version { get; set; }
    }
}
