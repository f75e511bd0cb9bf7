using System.Collections.Generic;

// The graph contracts shared by GraphAdjacencyList (115), Implementation's Dijkstra (117) and the
// path calculator (090). They live in this project so that 117 and 090 reference 115 without a cycle.
namespace Contracts
{
    public interface IVertex
    {
        int Identifier { get; }
    }

    public interface IEdge
    {
        IVertex From { get; }
        IVertex To { get; }
        double Weight { get; }
    }

    public interface IGraph
    {
        IGraph AddEdge(IVertex i, IVertex j, double w);
        IVertex AddVertex(IVertex v);
        List<IVertex> GetListOfVertices();
        LinkedList<IEdge> GetListOfEdges(IVertex vertex);
        double GetWeight(IVertex i, IVertex j);
    }
}
