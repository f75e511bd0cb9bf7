/*
 * Defines a graph vertex that holds a value, its own cost and a list of outgoing edges. It also
 * carries the LowestCost and From fields, which Graph.ShortestPath resets and fills in on every
 * run.
 */
using System.Collections.Generic;

namespace SelnoTix.Utility.ATCRoute
{
    public class Node<T>
    {
        private T data;
        /// <summary>
        /// Added to a path's total each time the path enters this node.
        /// </summary>
        public double cost;
        public double LowestCost;
        /// <summary>
        /// The predecessor on the cheapest path found so far; it is null for the start node and for
        /// unreached nodes.
        /// </summary>
        public Node<T> From;

        private List<Neighbour<T>> neighbours;

        public Node()
        {
            neighbours = new List<Neighbour<T>>();
            cost = 0;
            LowestCost = 0;
            From = null;
        }

        public Node(T data)
        {
            this.data       = data;
            cost            = 0;
            neighbours      = new List<Neighbour<T>>();
            LowestCost      = 0;
            From            = null;
        }

        /// <summary>
        /// LowestCost also starts at c, but ShortestPath overwrites it before using it.
        /// </summary>
        public Node(T data, double c)
        {
            this.data       = data;
            cost            = c;
            neighbours      = new List<Neighbour<T>>();
            LowestCost      = c;
            From            = null;
        }

        public T Value
        {
            set { data    = value; }
            get { return data; }
        }

        public List<Neighbour<T>> Neighbours
        {
            set { }
            // Returns the live edge list; Graph reads it to find leaves and to relax edges during
            // the search.
            get { return neighbours; }
        }

        public void AddNeighbour(Node<T> node, double c)
        {
            Neighbour<T> newNeighbour = new Neighbour<T>();

            newNeighbour.Cost   = c;
            newNeighbour.Dst    = node;

            neighbours.Add(newNeighbour);
        }

        /// <summary>
        /// Removes only the first edge whose destination is this same node object and returns true,
        /// or returns false if there is none. Duplicate edges to the same node stay.
        /// </summary>
        public bool RemoveNeighbour(Node<T> node)
        {
            bool hasNeighbours = false;

            for (int i = 0; i < neighbours.Count; i++)
            {
                if (neighbours[i].Dst == node)
                {
                    neighbours.RemoveAt(i);
                    return true;
                }
            }

            return hasNeighbours;
        }
    }
}
