/*
 * Tests the Dijkstra implementation on a six-vertex network: the distance to each vertex, the path
 * from the source, a second Run from another source on the same object, refusal of a negative
 * weight, and a second search on another thread in the middle of this one.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Contracts;
using GraphAdjacencyList;
using Implementation;
using PriorityQueue;
using Xunit;

namespace SelnoTix.Tests.Dijkstra
{
    public class DijkstraTests
    {
        // s=0 t=1 x=2 y=3 z=4, a textbook network; 5 is unreachable
        static (Graph graph, Vertex[] v) Network()
        {
            var graph = new Graph();
            // Vertices 0 to 5 are added in order, so v[i] carries number i.
            var v = Enumerable.Range(0, 6).Select(i => (Vertex)graph.AddVertex(new Vertex(i))).ToArray();
            graph.AddEdge(v[0], v[1], 10).AddEdge(v[0], v[3], 5).AddEdge(v[1], v[2], 1).AddEdge(v[1], v[3], 2)
                 .AddEdge(v[3], v[1], 3).AddEdge(v[3], v[2], 9).AddEdge(v[3], v[4], 2).AddEdge(v[2], v[4], 4)
                 .AddEdge(v[4], v[2], 6).AddEdge(v[4], v[0], 7).AddEdge(v[5], v[0], 1);
            return (graph, v);
        }

        [Fact]
        public void FindsShortestDistancesFromSource()
        {
            var (graph, v) = Network();
            var dijkstra = new Implementation.Dijkstra(graph).Run(v[0]);

            // From s: y is 5 and t is 8 via y (5+3 beats the direct 10). Then x is 9 via t and z
            // is 7 via y. Vertex 5 has no incoming edge, so it stays at int.MaxValue.
            Assert.Equal(new double[] { 0, 8, 9, 5, 7, int.MaxValue }, v.Select(dijkstra.GetShortestPathTo));
        }

        [Fact]
        public void ListsPathFromSourceOrJustTheUnreachableVertex()
        {
            var (graph, v) = Network();
            var dijkstra = new Implementation.Dijkstra(graph).Run(v[0]);

            // The path follows the cheapest predecessors back from x: s, y, t, x.
            Assert.Equal(new IVertex[] { v[0], v[3], v[1], v[2] }, dijkstra.GetShortestPathListTo(v[2]));
            // For an unreachable vertex, the list holds only that vertex.
            Assert.Equal(new IVertex[] { v[5] }, dijkstra.GetShortestPathListTo(v[5]));
        }

        [Fact]
        public void RunsAgainFromAnotherSource()
        {
            var (graph, v) = Network();
            var dijkstra = new Implementation.Dijkstra(graph).Run(v[0]).Run(v[3]);

            // From y: t is 3, z is 2, x is 4 via t, and s is 9 via z (2+7). The earlier run from s
            // leaves no trace.
            Assert.Equal(new double[] { 9, 3, 4, 0, 2, int.MaxValue }, v.Select(dijkstra.GetShortestPathTo));
        }

        [Fact]
        public void NegativeWeightStopsTheRun()
        {
            var graph = new Graph();
            var a = graph.AddVertex(new Vertex(1));
            var b = graph.AddVertex(new Vertex(2));
            graph.AddEdge(a, b, -2);

            // Adding the negative edge succeeds; Run is what throws.
            Assert.Throws<InvalidOperationException>(() => new Implementation.Dijkstra(graph).Run(a));
        }

        // The network's graph, which runs a whole other search on another thread when the first
        // vertex's edges are asked for, i.e. in the middle of this search.
        class InterruptedGraph : IGraph
        {
            public Graph Inner;
            public Action Interrupt;
            public IGraph AddEdge(IVertex i, IVertex j, double w) => Inner.AddEdge(i, j, w);
            public IVertex AddVertex(IVertex v) => Inner.AddVertex(v);
            public List<IVertex> GetListOfVertices() => Inner.GetListOfVertices();
            public double GetWeight(IVertex i, IVertex j) => Inner.GetWeight(i, j);
            public LinkedList<IEdge> GetListOfEdges(IVertex vertex)
            {
                // The interrupt is taken and cleared before it is called, so it fires only once,
                // on the first edge lookup.
                var interrupt = Interrupt;
                Interrupt = null;
                interrupt?.Invoke();
                return Inner.GetListOfEdges(vertex);
            }
        }

        [Fact]
        public void ASearchOnAnotherThreadLeavesThisSearchsEstimates()
        {
            var (graph, v) = Network();
            var (other, w) = Network();
            var interrupted = new InterruptedGraph { Inner = graph };
            // Join blocks until the other thread's full search on the second network ends, so that
            // search starts and finishes inside this search's first edge lookup.
            interrupted.Interrupt = () => { var t = new System.Threading.Thread(() => new Implementation.Dijkstra(other).Run(w[0])); t.Start(); t.Join(); };

            var dijkstra = new Implementation.Dijkstra(interrupted).Run(v[0]);

            // The distances equal those of the uninterrupted run, so the other search left this
            // one's estimates unchanged.
            Assert.Equal(new double[] { 0, 8, 9, 5, 7, int.MaxValue }, v.Select(dijkstra.GetShortestPathTo));
        }
    }
}
