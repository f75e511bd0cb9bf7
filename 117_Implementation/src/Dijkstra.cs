/*
 * Computes single-source shortest paths over an IGraph by Dijkstra's method, keeping each vertex's
 * distance estimate and predecessor in dictionaries keyed by vertex. Run resets the estimates,
 * then enqueues one PriorityElement per vertex. Those elements read their priority from the same
 * estimate dictionary through a static reference, so lowering an estimate and calling DecreaseKey
 * reorders the queue. The query methods read the results after Run.
 */
using System;
using System.Collections.Generic;
using Contracts;
using PriorityQueue;

namespace Implementation
{
    public class Dijkstra
    {
        private IGraph graph;
        /// <summary>
        /// Int32.MaxValue stands for unreached; the source starts at 0.
        /// </summary>
        private Dictionary<IVertex, double> shortestPathEstimate;
        /// <summary>
        /// Null marks the source or a vertex no relaxation has reached; GetShortestPathListTo stops
        /// its walk there.
        /// </summary>
        private Dictionary<IVertex, IVertex> predecessor;
        /// <summary>
        /// Maps each vertex to the one queue element made for it, so Relax can pass that same
        /// object to DecreaseKey.
        /// </summary>
        private Dictionary<IVertex, PriorityElement> priorityElements;
        private PriorityQueue<PriorityElement> queue;

        public Dijkstra(IGraph graph)
        {
            this.graph = graph;
            this.shortestPathEstimate = new Dictionary<IVertex, double>();
            this.predecessor = new Dictionary<IVertex, IVertex>();
            this.priorityElements = new Dictionary<IVertex, PriorityElement>();
            this.queue = new PriorityQueue<PriorityElement>();
        }

        /// <summary>
        /// Returns this so a query can be chained onto the run; calling it again resets estimates
        /// and predecessors first.
        /// </summary>
        public Dijkstra Run(IVertex source)
        {
            this.InitializeSingleSource(this.graph, source);
            this.InitializeQueue(this.graph, source);

            while (this.queue.Count() > 0)
            {
                PriorityElement priorityElement = this.queue.Dequeue();

                foreach (IEdge outgoingEdge in this.graph.GetListOfEdges(priorityElement.Vertex))
                {
                    this.Relax(priorityElement.Vertex, outgoingEdge.To);
                }
            }

            return this;
        }

        private void Relax(IVertex u, IVertex v)
        {
            double weight = this.graph.GetWeight(u, v);          

            // Int32.MaxValue here means no edge or an unreached u; returning early also avoids
            // adding a weight to that sentinel.
            if (weight == int.MaxValue || this.shortestPathEstimate[u] == int.MaxValue)
            {
                return;
            }

            // For example, with u at 3, a weight of 2 and v at 10, v drops to 5 and records u as
            // its predecessor.
            if (this.shortestPathEstimate[v] > this.shortestPathEstimate[u] + weight)
            {
                this.shortestPathEstimate[v] = this.shortestPathEstimate[u] + weight;
                this.predecessor[v] = u;
                // The element's priority is read from the dictionary entry just updated, so the
                // queue sees the new key.
                this.queue.DecreaseKey(this.priorityElements[v]);
            }
        }

        private void InitializeSingleSource(IGraph graph, IVertex source)
        {
            List<IVertex> vertices = graph.GetListOfVertices();
            this.shortestPathEstimate.Clear();
            this.predecessor.Clear();

            foreach (IVertex vertex in vertices)
            {
                this.shortestPathEstimate.Add(vertex, Int32.MaxValue);
                this.predecessor.Add(vertex, null);
            }

            this.shortestPathEstimate[source] = 0;
        }         
     
        public double GetShortestPathTo(IVertex i)
        {
            return this.shortestPathEstimate[i];
        }

        /// <summary>
        /// Walks predecessors from i back to null, then reverses: for s→a→b, [b,a,s] becomes
        /// [s,a,b]. An unreached vertex yields just [i].
        /// </summary>
        public List<IVertex> GetShortestPathListTo(IVertex i)
        {
            List<IVertex> list = new List<IVertex>();

            list.Add(i);
            IVertex current = i;
            do
            {
                current = this.predecessor[current];
                if (current == null)
                {
                    break;
                }
                list.Add(current);
            } while (true);

            list.Reverse();

            return list;
        }

        private void InitializeQueue(IGraph graph, IVertex source)
        {
            this.priorityElements.Clear();
            // Must be set before any Enqueue, because queue comparisons read priorities through
            // this static reference.
            PriorityElement.SetShortestPathEstimate(this.shortestPathEstimate);
            foreach (IVertex vertex in graph.GetListOfVertices())
            {
                PriorityElement element = new PriorityElement() { Vertex = vertex };

                if (vertex == source)
                {
                    this.shortestPathEstimate[vertex] = 0;
                    PriorityElement.SetShortestPathEstimate(this.shortestPathEstimate);
                }
                else
                {
                    this.shortestPathEstimate[vertex] = Int32.MaxValue;
                }

                this.priorityElements.Add(vertex, element);
                this.queue.Enqueue(element);
            }            
        }    
    }    
}
