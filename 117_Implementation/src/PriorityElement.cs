using System;
using System.Collections.Generic;
using Contracts;

namespace Implementation
{
    /// <summary>
    /// Orders vertices by their current shortest-path estimate for the priority queue.
    /// </summary>
    public class PriorityElement : IComparable<PriorityElement>
    {
        /// <summary>
        /// Static and shared by all instances of one thread, so it must be set before any element is
        /// compared; a run on another thread keeps its own.
        /// </summary>
        [ThreadStatic]
        private static Dictionary<IVertex, double> shortestPathEstimate;

        public IVertex Vertex { get; set; }

        /// <summary>
        /// The priority is not stored here. It changes whenever the shared estimate for Vertex
        /// changes.
        /// </summary>
        public double Priority
        {
            get
            {
                return shortestPathEstimate[this.Vertex];
            }
        }

        public int CompareTo(PriorityElement other)
        {
            if (this.Priority < other.Priority)
            {
                return -1;
            }
            else if (this.Priority > other.Priority)
            {
                return 1;
            }
            else
            {
                return 0;
            } 
        }

        public static void SetShortestPathEstimate(Dictionary<IVertex, double> estimate)
        {
            shortestPathEstimate = estimate;
        }

        public override string ToString()
        {
            return this.Priority.ToString();
        }
    }
}
