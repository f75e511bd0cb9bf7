/*
 * Holds the data of one layout. Name, file path and content can be set only inside the assembly,
 * while the read-only flag, activation time and version stay publicly settable.
 */
using System;

namespace SelnoTix.FlightPlanning.Layout.DataModel
{
    class Layout : ILayout
    {
        public string Name { get; internal set; }

        public string FilePath { get; internal set; }

        public string Content { get; internal set; }

        public bool IsReadOnly { get; set; }

        public DateTime LatestActivation { get; set; }
        public string Version { get; set; }
    }
}
