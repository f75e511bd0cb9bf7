/*
 * Layered directed graph of candidate route points with a shortest-path search. Each AddNextStep
 * call links every current leaf, a node with no outgoing edges, to the new element or elements, so
 * successive calls build layers; an edge costs the edge calculator's value and entering a node
 * adds that node's own cost. ShortestPath searches from the first node added and traces back from
 * the last node added, so callers must add the start first and the goal last.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Utility.AtcRouteResolver.Graph
{
    internal class Graph<T>
    {
        /// <summary>
        /// Kept in insertion order: index 0 is the search start and the last entry the search
        /// target.
        /// </summary>
        private List<Node<T>> nodes;

        public delegate double EdgeCostCalculator(T src, T dst);
        private EdgeCostCalculator CalculateEdgeCost;

        public delegate double NodeCostCalculator(T node);
        private NodeCostCalculator CalculateNodeCost;
        
        /// <summary>
        /// Default edge cost (zero)
        /// </summary>
        private double DefaultEdgeCost(T src, T dst)
        {
            return 0;
        } 

        /// <summary>
        /// Default node cost (zero)
        /// </summary>
        private double DefaultNodeCost(T node)
        {
            return 0;
        }

        /// <summary>
        /// With both costs zero every path between two nodes costs the same.
        /// </summary>
        public Graph()
        {
            this.nodes = new List<Node<T>>();
            this.CalculateEdgeCost = new EdgeCostCalculator(this.DefaultEdgeCost);
            this.CalculateNodeCost = new NodeCostCalculator(this.DefaultNodeCost);
        }

        /// <summary>
        /// Wraps the supplied calculators; edge cost is taken per link and node cost once per node
        /// when it is created.
        /// </summary>
        public Graph(EdgeCostCalculator ECC, NodeCostCalculator NCC)
        {
            this.nodes = new List<Node<T>>();
            this.CalculateEdgeCost = new EdgeCostCalculator(ECC);
            this.CalculateNodeCost = new NodeCostCalculator(NCC);
        }

        /// <summary>
        /// builds a list of nodes to be extendad (those with no outgoing edges)
        /// </summary>
        public List<Node<T>> BuildExtendList()
        {
            List<Node<T>> extendNodes = new List<Node<T>>();
            // Scans newest first, so leaves come back in reverse insertion order; a node just
            // added with no links is also a leaf.
            for (int i = nodes.Count; i > 0; i--)
            {
                if (nodes[i - 1].Neighbours.Count == 0)
                {
                    extendNodes.Add(nodes[i - 1]);
                }
            }
            return extendNodes;
        }

        /// <summary>
        /// adds a single new value to the graph
        /// </summary>
        public void AddNextStep(T element)
        {
            // Leaves are collected before the new node is added so it is never linked to itself.
            List<Node<T>> extendNodes = BuildExtendList();
            var nn = new Node<T>(element, CalculateNodeCost(element));

            nodes.Add(nn);

            foreach (var node in extendNodes)
            {
                double cost = CalculateEdgeCost(node.Value, element);
                node.AddNeighbour(nn, cost);
            }
        }

        /// <summary>
        /// adds a serie of new values to the graph in parallel
        /// </summary>
        public void AddNextStep(IEnumerable<T> list)
        {
            // Leaves are collected once, so the elements of one call become parallel siblings:
            // three alternatives each get an edge from every earlier leaf but none from each
            // other.
            List<Node<T>> extendNodes = BuildExtendList();
            foreach (var element in list)
            {
                var nn = new Node<T>(element, CalculateNodeCost(element));
                nodes.Add(nn);

                foreach (var node in extendNodes)
                {
                    double cost = CalculateEdgeCost(node.Value, element);
                    node.AddNeighbour(nn, cost);
                }
            }
        }

        /// <summary>
        /// adds a serie of new alternative node-element series to the graph
        /// </summary>
        public void AddNextStep(List<List<T>> lists)
        {
            // Each inner list becomes a chain: its first element is linked from every earlier
            // leaf, later ones only from their predecessor, and node costs are set to 0 instead of
            // using the node calculator. Chain ends become the leaves for the next step; empty
            // lists are skipped.
            List<Node<T>> extendNodes = BuildExtendList();
            foreach (var list in lists)
            {
                if (list.Count > 0)
                {
                    // add the first element
                    var tmp = new Node<T>(list[0], 0);
                    nodes.Add(tmp); // add to the nodes list

                    foreach (var node in extendNodes)
                    {
                        double cost = CalculateEdgeCost(node.Value, tmp.Value);
                        node.AddNeighbour(tmp, cost);
                    }

                    Node<T> previousNode = tmp;

                    // add consecutively the other elements and neighbours equal to 0 to the current node
                    for (int i = 1; i < list.Count; i++)
                    {
                        var newNode = new Node<T>(list[i], 0);
                        nodes.Add(newNode);

                        double cost = CalculateEdgeCost(previousNode.Value, newNode.Value);
                        previousNode.AddNeighbour(newNode, cost);

                        previousNode = newNode;
                    }
                }
            }
        }

        /// <summary>
        /// removes the latest step from the graph
        /// </summary>
        public void RemoveLastStep()
        {
            // For each current leaf, every node with edges is asked to drop its edge to that leaf,
            // then the leaf is removed, so the previous layer becomes the leaves again.
            List<Node<T>> extendNodes = BuildExtendList();
            foreach (Node<T> datanode in extendNodes)
            {
                for (int i = nodes.Count; i > 0; i--)
                {
                    if (nodes[i - 1].Neighbours.Count > 0)
                    {
                        if (!nodes[i - 1].RemoveNeighbour(datanode))
                        {
                            continue;
                        }
                    }
                }
                nodes.Remove(datanode);
            }
        }

        /// <summary>
        /// Returns the live list; assignments through the setter are ignored.
        /// </summary>
        public List<Node<T>> Nodes
        {
            get { return nodes; }
            set { }
        }
        /// <summary>
        /// returns the shortest path to the last nodes in the graph
        /// </summary>
        public List<T> ShortestPath()
        {
            if (nodes.Count == 0)
            {
                return new List<T>();
            }

            List<Node<T>> visitNodes = new List<Node<T>>();

            foreach (var node in nodes)
            {
                // Costs and back-links are reset so repeated calls start from a clean state.
                node.LowestCost = double.MaxValue;
                node.From = null;
                visitNodes.Add(node);
            }

            // The start's cost includes its own node cost.
            nodes[0].LowestCost = nodes[0].cost;

            while (visitNodes.Count > 0)
            {
                // Linear scan for the unvisited node with the lowest cost; nodes still at
                // double.MaxValue are never picked, so the loop stops once only unreachable nodes
                // remain.
                double lowestCost = double.MaxValue;
                Node<T> current = null;
                foreach (Node<T> node in visitNodes)
                {
                    if (node.LowestCost < lowestCost)
                    {
                        lowestCost = node.LowestCost;
                        current = node;
                    }
                }

                if (current == null)
                {
                    break;
                }

                foreach (Neighbour<T> neighbour in current.Neighbours)
                {
                    // Path cost so far plus the neighbour's node cost plus the edge cost: a 100 NM
                    // leg to a waypoint costs 110, a 95 NM leg to an NDB 115, so the waypoint is
                    // preferred.
                    double newLow = lowestCost + neighbour.Dst.cost + neighbour.Cost;

                    if (newLow < neighbour.Dst.LowestCost)
                    {
                        neighbour.Dst.LowestCost = newLow;
                        neighbour.Dst.From = current;
                    }
                }
                visitNodes.Remove(current);
            }

            List<T> path = new List<T>();
            // Follows back-links from the last node; if it was never reached, the path holds only
            // that node.
            for (Node<T> current = nodes.Last(); current != null; current = current.From)
            {
                path.Add(current.Value);
            }
            // Reversed so the path runs start to target.
            path.Reverse();
            return path;
        }

    }
}
