#region Imports

using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.Common.Collections.Generic;

#endregion

namespace GarbeNix.Common.Graphs {
    /// <summary>
    /// Represents a relationship (graph) between two objects.
    /// </summary>
    /// <typeparam name="T">The type of object relationship to graph</typeparam>
    public class Graph<T> where T : System.IComparable {
        /// <summary>
        /// An edge is compared by reference only, which matters for the Except call in
        /// HasIncomingEdges. Two AddEdge calls with the same pair give two separate edges.
        /// </summary>
        private class Edge {
            public Edge(T source, T sink)
            {
                Source = source;
                Sink = sink;
            }

            public T Source { get; private set; }
            public T Sink { get; private set; }
        }

        private readonly List<Edge> _edges = new List<Edge>();
        private readonly HashSet<T> _nodes = new HashSet<T>();

        /// <summary>
        ///   Initializes a new instance of the <see cref = "Graph{T}" /> class.
        /// </summary>
        public Graph() {
        }

        /// <summary>
        /// Adds an edge relationship from one object to another.
        /// </summary>
        /// <param name="source">The source object.</param>
        /// <param name="sink">The sink object.</param>
        public void AddEdge(T source, T sink) {
            // The HashSet keeps each node once, however many edges use it.
            _nodes.Add(source);

            _nodes.Add(sink);

            // Duplicate edges are kept. Each one is still followed when a tree is built, so the
            // sink shows up under its source more than once.
            _edges.Add(new Edge(source, sink));
        }

        /// <summary>
        /// Adds a node to the graph.
        /// </summary>
        /// <param name="node">The node to add.</param>
        public void AddNode(T node) {
            _nodes.Add(node);
        }

        /// <summary>
        /// Performs a topological sort on the graph, returning the objects in the order
        /// where source objects will preceed sink objects
        /// </summary>
        /// <returns>A topologically sorted object list</returns>
        /// <exception cref="InvalidOperationException">The graph contains cycles.</exception>
        /// <exception cref="InvalidOperationException">There are no objects without incoming edges.</exception>
        /// <see cref="http://en.wikipedia.org/wiki/Topological_sorting"/>
        public IEnumerable<T> TopologicalSort() {
            // Kahn's algorithm. The queue holds nodes whose remaining incoming edges have all been
            // consumed.
            Queue<T> sq2 = new Queue<T>();
            List<T> sortedList = new List<T>();

            // This list holds the edges already consumed, not the edges left. An edge counts as
            // remaining only while it is missing from this list.
            List<Edge> edges = new List<Edge>();

            // While nothing has been consumed yet, this picks the nodes that have no incoming
            // edges at all.
            foreach (T n in _nodes.Where(n=> !HasIncomingEdges(n, edges))) {
                sq2.Enqueue(n);
            }

            // An empty graph also lands here, because it has no starting nodes either.
            if (sq2.Count == 0) {
                throw new System.InvalidOperationException("There are no objects without incoming edges. This may indicate that the graph contains cycles, which is not supported.");
            }

            while (sq2.Count > 0) {
                T n = sq2.Dequeue();
                sortedList.Add(n);

                //finding outgoing edges
                foreach (Edge e in _edges) {
                    if (e.Source.Equals(n)) {
                        T childNode = e.Sink;
                        // The edge is marked consumed before the check below, so the sink is
                        // queued only once its last incoming edge is gone. Example: with edges A→C
                        // and B→C, C is queued only after both A and B have been dequeued.
                        edges.Add(e); //removing edge

                        //check if sink has no incoming edges
                        if (!HasIncomingEdges(childNode, edges)) {
                            sq2.Enqueue(childNode);
                        }
                    }
                }
            }

            // Nodes on a cycle never reach zero incoming edges, so they never enter the list. A
            // count below the node count therefore means a cycle exists.
            if (sortedList.Count != _nodes.Count) {
                throw new System.InvalidOperationException("The graph contains cycles, which is not supported.");
            }

            return sortedList;
        }

        private bool HasIncomingEdges(T connection, IEnumerable<Edge> edges) {
            // Except builds a set of the consumed edges on every call. A full sort therefore costs
            // roughly edges squared times nodes.
            return _edges.Except(edges).Any(edge => edge.Sink.Equals(connection));
        }

        /// <summary>
        /// Creates a tree by performing a topological sort and using the first value in the sort as the root.
        /// </summary>
        /// <returns></returns>
        public TreeNode<T> CreateTree() {
            // With several root nodes, only the first one in sort order is used. Nodes that cannot
            // be reached from it are left out of the tree.
            return this.CreateTree(this.TopologicalSort().FirstOrDefault());
        }

        /// <summary>
        /// Creates a tree by starting with the provided start node as the root and goes down the graph.
        /// </summary>
        /// <param name="startNode">The node to start the tree with.</param>
        /// <returns>A tree representation of the graph from the provided node.</returns>
        /// <exception cref="ArgumentException"><paramref name="startNode"/> is not a node of the graph.</exception>
        public TreeNode<T> CreateTree(T startNode) {
            // Checks membership with the HashSet's default equality, so value types or types that
            // override Equals are matched by value.
            if (!_nodes.Contains(startNode))
                throw new ArgumentException("Please provide a valid start node.", "startNode");

            TreeNode<T> rootNode = new TreeNode<T>(startNode);

            Queue<TreeNode<T>> nodesToProcess = new Queue<TreeNode<T>>();

            nodesToProcess.Enqueue(rootNode);

            Queue<HashSet<T>> pathsToProcess = new Queue<HashSet<T>>();
            pathsToProcess.Enqueue(new HashSet<T> { startNode });

            // Breadth-first walk without a visited set. A node reachable by several paths is
            // copied once per path, and a node already on the current path is added as a leaf
            // and not walked again.
            while (nodesToProcess.Count > 0) {
                var parentNode = nodesToProcess.Dequeue();
                var path = pathsToProcess.Dequeue();
                foreach (Edge edge in _edges.Where(e => e.Source.Equals(parentNode.Value))) {
                    var childNode = parentNode.Add(edge.Sink);
                    if (path.Contains(edge.Sink)) {
                        continue;
                    }
                    nodesToProcess.Enqueue(childNode);
                    pathsToProcess.Enqueue(new HashSet<T>(path) { edge.Sink });
                }
            }

            return rootNode;
        }
    }
}
