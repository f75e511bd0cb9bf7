using System.Collections.Generic;

// The graph contracts shared by GraphAdjacencyList, Implementation's Dijkstra and the
// path calculator. They live in this project so that Implementation and the path calculator reference GraphAdjacencyList without a cycle.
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
