/*
 * Defines the graph pieces used for route search: a directed link whose ends and weight are fixed
 * when it is built, and a vertex that carries names, a position and a route node type.
 */
using SelnoTix.Legacy.Navigation;
using Contracts;
using GraphAdjacencyList;
using System.Linq;

namespace SelnoTix.BusinessLogic.PathCalculator
{
    public class EdgeInfo : IEdge
    {
        public EdgeInfo(IVertex from, IVertex to, double weight)
        {
            From = from;
            To = to;
            Weight = weight;
        }

        public double Weight { get; }
        public IVertex From { get; }
        public IVertex To { get; }
        public string Name { get; set; }
    }

    public class NodeInfo : Vertex
    {
        /// <summary>
        /// Takes the current value of the shared static counter as its identifier and then advances
        /// it, so each node built this way gets the next number.
        /// </summary>
        public NodeInfo() : base(NodeIdentifierCounter++)
        {
        }
        public NodeInfo(int identifier) : base(identifier)
        {
        }
        
        public string UniqueName { get; set; }
        public string Name { get; set; }

        public clsPosition Position { get; set; }

        public SelnoTix.Legacy.AutorouteClasses.NodeType NodeType { get; set; }

        public static int NodeIdentifierCounter = 1;
    }
}
