/*
 * Builds a layered directed graph and finds the cheapest path from its first node to its last.
 * Each AddNextStep call links every current leaf (a node with no outgoing edges) to the nodes it
 * adds, so each step fans out from the previous one. RemoveLastStep undoes a step by deleting the
 * current leaves. ShortestPath runs a Dijkstra-style search over the same Node objects,
 * overwriting their LowestCost and From fields on every run.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace SelnoTix.Utility.ATCRoute
{
    internal class Graph<T>
    {
        /// <summary>
        /// Gives the cost of the edge from one element to the next one.
        /// </summary>
        public delegate double EdgeCostCalculator(T src, T dst);
        /// <summary>
        /// Gives the cost of passing through an element; ShortestPath adds it each time a path
        /// enters the node.
        /// </summary>
        public delegate double NodeCostCalculator(T node);

        private List<Node<T>> nodes;

        /// <summary>
        /// The parameterless constructor sets both calculators to methods that return zero, so
        /// every path then costs zero and ShortestPath settles ties by candidate order.
        /// </summary>
        private EdgeCostCalculator CalculateEdgeCost;
        private NodeCostCalculator CalculateNodeCost;

        private double DefaultEdgeCost(T src, T dst) { return 0; }
        private double DefaultNodeCost(T node) { return 0; }

        public Graph()
        {
            nodes = new List<Node<T>>();
            CalculateEdgeCost = new EdgeCostCalculator(DefaultEdgeCost);
            CalculateNodeCost = new NodeCostCalculator(DefaultNodeCost);
        }

        public Graph(EdgeCostCalculator ECC, NodeCostCalculator NCC)
        {
            nodes = new List<Node<T>>();
            CalculateEdgeCost = new EdgeCostCalculator(ECC);
            CalculateNodeCost = new NodeCostCalculator(NCC);
        }

        /// <summary>
        /// Collects the nodes with no outgoing edges, scanning from the back, so they come out
        /// newest first; on an empty graph the list is empty.
        /// </summary>
        public List<Node<T>> BuildExtendList()
        {
            List<Node<T>> extendList = new List<Node<T>>();
            
            for (int i = nodes.Count; i > 0 ; i--)
            {
                if(nodes[i-1].Neighbours.Count == 0)
                {
                    extendList.Add(nodes[i - 1]);
                }
            }

            return extendList;
        }

        public void AddNextStep(T element)
        {
            // The leaves are taken before the new node is added, so the new node does not link to
            // itself, and on an empty graph it simply becomes the start node.
            List<Node<T>> extendList = BuildExtendList();
            Node<T> newNode = new Node<T>(element, CalculateNodeCost(element));
            
            nodes.Add(newNode);

            foreach (var node in extendList)
            {
                double cost = CalculateEdgeCost(node.Value, element);
                node.AddNeighbour(newNode, cost);
            }
        }

        public void AddNextStep(IEnumerable<T> list)
        {
            // Computing the leaves once up front links each element to the old leaves only;
            // elements added in this same step never link to each other, and each becomes a leaf.
            List<Node<T>> extendList = BuildExtendList();

            foreach (var element in list)
            {
                Node<T> newNode = new Node<T>(element, CalculateNodeCost(element));
                nodes.Add(newNode);
                
                foreach (var node in extendList)
                {
                    double cost = CalculateEdgeCost(node.Value, element);
                    node.AddNeighbour(newNode, cost);
                }
            }
        }

        public void AddNextStep(List<List<T>> lists)
        {
            // Each non-empty inner list becomes a chain hanging off every current leaf; for lists
            // [A,B] and [C], the leaves get edges to A and C, and A gets an edge to B. Empty inner
            // lists are skipped.
            List<Node<T>> extendList = BuildExtendList();
            foreach (var list in lists)
            {
                if (list.Count > 0)
                {
                    // The one-argument constructor leaves the node cost at zero; CalculateNodeCost
                    // is not used for chain nodes.
                    Node<T> newNode = new Node<T>(list[0]);
                    nodes.Add(newNode);

                    foreach (var node in extendList)
                    {
                        double cost = CalculateEdgeCost(node.Value, newNode.Value);
                        node.AddNeighbour(newNode, cost);
                    }

                    Node<T> lastNode = newNode;

                    for (int i = 1; i < list.Count; i++)
                    {
                        Node<T> curNode = new Node<T>(list[i]);
                        nodes.Add(curNode);

                        double cost = CalculateEdgeCost(lastNode.Value, curNode.Value);
                        lastNode.AddNeighbour(curNode, cost);
                        lastNode = curNode;
                    }
                }
            }
        }

        /// <summary>
        /// Drops the current leaves and unlinks them from every node that points to them, so the
        /// tails of all alternative chains become leaves again.
        /// </summary>
        public void RemoveLastStep()
        {
            var extendList = BuildExtendList();

            foreach (var node in extendList)
            {
                // Each node that has edges loses at most one edge to this leaf, because
                // RemoveNeighbour deletes only the first match.
                for (int i = nodes.Count; i > 0; i--)
                {                    
                    if(nodes[i-1].Neighbours.Count > 0)
                    {
                        bool hasChild = nodes[i - 1].RemoveNeighbour(node);                    

                        if (!hasChild)
                        {
                            continue;
                        }
                    }
                }
                // The leaf leaves the node list only after its incoming edges are gone, so no
                // surviving node points at a removed node.
                nodes.Remove(node);
            }
        }

        public List<Node<T>> Nodes
        {
            set { }
            // Returns the live list, so changes a caller makes to it change the graph.
            get { return nodes; }
        }

        public List<T> ShortestPath()
        {
            if(nodes.Count == 0)
            {
                return new List<T>();
            }

            // Every node starts at an infinite cost with no predecessor, so results left over from
            // an earlier run are cleared.
            List<Node<T>> candidates = new List<Node<T>>();
            foreach (Node<T> point in nodes)
            {
                point.LowestCost = Double.MaxValue;
                point.From = null;
                candidates.Add(point);
            }

            // The start node's path cost is its own node cost; with a node cost of 1, the search
            // starts from 1, not 0.
            nodes[0].LowestCost = nodes[0].cost;

            while(candidates.Count > 0)
            {
                double lowestCost = Double.MaxValue;
                Node<T> lowestCostNode = null;

                // A linear scan picks the cheapest unsettled node, which makes the search O(n²);
                // the greedy choice gives correct results only when all costs are non-negative.
                for(int i = 0; i < candidates.Count; i++)
                {
                    if(candidates[i].LowestCost < lowestCost)
                    {
                        lowestCost = candidates[i].LowestCost;
                        lowestCostNode = candidates[i];
                    } 
                }


                // No candidate below Double.MaxValue means the remaining nodes cannot be reached
                // from the start, so the search stops.
                if (lowestCostNode == null)
                {
                    break;
                }

                foreach (var item in lowestCostNode.Neighbours)
                {
                    // A path's cost adds the destination's node cost and the edge cost; for
                    // example, 1 at the source, an edge of 2 and a node cost of 3 give 6.
                    double cost = lowestCost + item.Dst.cost + item.Cost;

                    if(cost < item.Dst.LowestCost)
                    {
                        item.Dst.LowestCost = cost;
                        item.Dst.From = lowestCostNode;
                    }
                }

                candidates.Remove(lowestCostNode);
            }

            List<T> route = new List<T>();
            // The route is traced backwards from the last node added; if that node is unreachable,
            // the route holds only that node.
            for (Node<T> point = nodes.Last(); point != null; point = point.From)
            {
                route.Add(point.Value);
            }
            route.Reverse();

            return route;
        }

    }
}
