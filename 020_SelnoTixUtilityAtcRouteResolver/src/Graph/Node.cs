/*
 * A graph vertex holding a value and its outgoing edges, plus public cost, LowestCost and From
 * fields that a path search can read and overwrite. Edges are added one at a time and removed by
 * target identity.
 */
using System.Collections.Generic;

namespace SelnoTix.Utility.AtcRouteResolver.Graph
{
    class Node<T>
    {
        private List<Neighbour<T>> neighbours;
        private T data;

        public Node()
        {
            this.neighbours = new List<Neighbour<T>>();
            this.cost = 0;
            this.LowestCost = 0;
            this.From = null;
        }

        public Node(T data)
        {
            this.data = data;
            this.cost = 0;
            this.neighbours = new List<Neighbour<T>>();
            this.LowestCost = 0;
            this.From = null;
        }

        /// <summary>
        /// Here LowestCost starts equal to the given cost. The other constructors start both at 0,
        /// and every constructor leaves From null.
        /// </summary>
        public Node(T data, double c)
        {
            this.data = data;
            this.cost = c;
            this.neighbours = new List<Neighbour<T>>();
            this.LowestCost = c;
            this.From = null;
        }

        public double cost;

        public double LowestCost;

        public Node<T> From;

        public T Value
        {
            set
            {
                this.data = value;
            }
            get
            {
                return this.data;
            }
        }

        /// <summary>
        /// Assigning to Neighbours has no effect. The edge list changes only through the returned
        /// reference or the add and remove methods.
        /// </summary>
        public List<Neighbour<T>> Neighbours
        {
            get
            {
                return neighbours;
            }
            set
            {
            }
        }

        /// <summary>
        /// There is no duplicate check, so adding the same node twice gives two edges.
        /// </summary>
        public void AddNeighbour(Node<T> node, double c)
        {
            Neighbour<T> n = new Neighbour<T>();
            n.Cost = c;
            n.Dst = node;
            this.neighbours.Add(n);
        }

        /// <summary>
        /// Removes only the first edge whose target is the same object, and returns false if there
        /// is none. For example, edges to A, B, A become B, A after removing A.
        /// </summary>
        public bool RemoveNeighbour(Node<T> node)
        {
            bool result = false;
            for (int i = 0; i < neighbours.Count; i++)
            {
                if (object.ReferenceEquals(neighbours[i].Dst, node))
                {
                    neighbours.RemoveAt(i);
                    return true;
                }
            }
            return result;
        }
    }
}
