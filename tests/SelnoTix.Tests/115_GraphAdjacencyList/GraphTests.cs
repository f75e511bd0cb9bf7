/*
 * Tests the adjacency-list graph: vertices listed in insertion order, one directed edge per
 * ordered pair of vertex objects, a weight of int.MaxValue where no edge exists, and a vertex's
 * text listing its edges.
 */
using System;
using GraphAdjacencyList;
using Xunit;

namespace SelnoTix.Tests.GraphAdjacencyList
{
    public class GraphTests
    {
        [Fact]
        public void BuildsDirectedNetworkAndRejectsDuplicateEdge()
        {
            var graph = new Graph();
            var a = graph.AddVertex(new Vertex(1));
            var b = graph.AddVertex(new Vertex(2));
            graph.AddEdge(a, b, 3).AddEdge(b, a, 4);

            Assert.Equal(new[] { a, b }, graph.GetListOfVertices());
            Assert.Single(graph.GetListOfEdges(a));
            Assert.Same(b, graph.GetListOfEdges(a).First.Value.To);
            // A second edge from a to the same b object throws, while the reverse edge b to a
            // added above is allowed.
            Assert.Throws<InvalidOperationException>(() => graph.AddEdge(a, b, 5));
            // a distinct Vertex with the same number is another endpoint
            graph.AddEdge(a, new Vertex(2), 6);
            Assert.Equal(2, graph.GetListOfEdges(a).Count);
        }

        [Fact]
        public void WeightIsMaxValueWithoutEdgeAndNegativeFailsOnRead()
        {
            var graph = new Graph();
            var a = graph.AddVertex(new Vertex(1));
            var b = graph.AddVertex(new Vertex(2));
            var c = graph.AddVertex(new Vertex(3));
            // Adding the negative edge is accepted; only reading its weight through GetWeight
            // throws.
            graph.AddEdge(a, b, 2.5).AddEdge(a, c, -1);

            Assert.Equal(2.5, graph.GetWeight(a, b));
            Assert.Equal(int.MaxValue, graph.GetWeight(b, a));
            Assert.Throws<InvalidOperationException>(() => graph.GetWeight(a, c));
        }

        [Fact]
        public void VertexTextListsEdges()
        {
            var graph = new Graph();
            var v = new Vertex(1);
            // The text is the vertex number, a colon, then each target and weight in braces in the
            // order added. These vertices were never passed to AddVertex.
            graph.AddEdge(v, new Vertex(2), 3).AddEdge(v, new Vertex(4), 5);

            Assert.Equal("1: {2 (3), 4 (5)}", v.ToString());
            Assert.Equal("7: {}", new Vertex(7).ToString());
        }
    }
}
