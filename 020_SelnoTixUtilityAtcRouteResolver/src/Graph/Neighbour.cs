/*
 * One directed edge of the graph: its target node and the cost of reaching it.
 */
namespace SelnoTix.Utility.AtcRouteResolver.Graph
{
    class Neighbour<T>
    {
        public Node<T> Dst;
        public double Cost;
    }
}
