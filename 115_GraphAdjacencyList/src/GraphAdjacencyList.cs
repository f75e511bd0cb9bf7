/*
 * Stores a directed weighted graph as adjacency lists: each Vertex owns a linked list of its
 * outgoing Edge objects, while Graph keeps a separate list of added vertices that AddEdge does not
 * consult. AddEdge appends to the source vertex's list, GetWeight scans that list, and
 * Vertex.ToString prints it. Vertices passed in must be the concrete Vertex type, because Graph
 * casts to it.
 */
using System;
using System.Collections.Generic;
using Contracts;

namespace GraphAdjacencyList
{
    public class Graph:IGraph
    {
        private List<IVertex> vertices;
        public Graph()
        {
            vertices = new List<IVertex>();
        }
        public IGraph AddEdge(IVertex i, IVertex j, double w)
        {
            IEdge newEdge = new Edge((Vertex) i, (Vertex) j, w);
            var currVertex = i as Vertex;
            foreach (var edge in currVertex.Neighbors)
            {
                // From and To are compared as references, so an edge between two distinct Vertex
                // objects with the same Identifier is not a duplicate, and the reverse pair j to i
                // is allowed.
                if (edge.From == newEdge.From && edge.To == newEdge.To)
                    throw new InvalidOperationException("Not allowed to have two edges on same vertices pair");
            }
            currVertex.Neighbors.AddLast(newEdge);
            return this;
        }
        public List<IVertex> GetListOfVertices()
        {
            return vertices;
        }

        public double GetWeight(IVertex i, IVertex j)
        {
            var currVertex = i as Vertex;
            foreach (Edge edge in currVertex.Neighbors)
            {
                if (edge.IsEqual(currVertex, j as Vertex))
                {
                    // Negative weights are accepted by AddEdge and only rejected here, when read.
                    if (edge.Weight < 0)
                        throw new InvalidOperationException("Weights cannot be negative");
                    return edge.Weight;
                }
            }
            // A missing edge reads as int.MaxValue, so callers can treat absence as an unreachable
            // distance.
            return int.MaxValue;
        }
        public IVertex AddVertex(IVertex v)
        {
            vertices.Add(v);
            return v;
        }
        public LinkedList<IEdge> GetListOfEdges(IVertex vertex)
        {
            var v = (Vertex) vertex;
            return v.Neighbors;
        }

    }
    public class Vertex : IVertex
    {
        public LinkedList<IEdge> Neighbors;
        public Vertex(int identifier)
        {
            Identifier = identifier;
            Neighbors = new LinkedList<IEdge>();
        }
        
        public int Identifier { get; private set; }
        public override string ToString()
        {
            string text = Identifier + ": {";
            foreach (IEdge edge in Neighbors)
            {
                // Only the last edge omits the trailing separator, giving output such as "1: {2
                // (3), 4 (5)}".
                if (edge == Neighbors.Last.Value)
                    text += edge.To.Identifier+" ("+edge.Weight+")";
                else
                    text += edge.To.Identifier + " (" + edge.Weight + "), ";
            }
            return text+"}";
        }
    }

    public class Edge : IEdge
    {
        private IVertex i;
        private IVertex j;
        public Edge(IVertex i, IVertex j, double weight)
        {
            this.i = i;
            this.j = j;
            Weight = weight;
        }
        public double Weight { get; set; }
        public bool IsEqual(Vertex i, Vertex j)
        {
            // Matches by reference identity and by direction, so (i, j) does not match an edge
            // stored as (j, i).
            if (this.i == i && this.j == j)
                return true;
            return false;
        }
        public Tuple<IVertex, IVertex> Vertices { get { return new Tuple<IVertex, IVertex>(i, j); } }
        public IVertex From { get { return i; } }
        public IVertex To { get { return j; } }
    }
}
