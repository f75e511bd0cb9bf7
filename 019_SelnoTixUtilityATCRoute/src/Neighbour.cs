using System.Linq;

namespace SelnoTix.Utility.ATCRoute
{
    public class Neighbour<T>
    {
        /// <summary>
        /// Edge cost only; ShortestPath adds the destination node's own cost to it.
        /// </summary>
        public double Cost;              // Cost to travel from its source to this node
        public Node<T> Dst;              // Destination Node
    }
}
