/*
 * Holds a directed graph as a set of nodes plus a list of edges and derives two views of it.
 * TopologicalSort orders nodes so each edge's source precedes its sink, and throws when a cycle
 * stops that from finishing. CreateTree unrolls everything reachable along outgoing edges into a
 * TreeNode hierarchy, either from a given node or from the first node of the sort. AddEdge
 * registers both endpoints, so nodes need not be added first.
 */
namespace GarbeNix.Common.Graphs
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using GarbeNix.Common.Collections.Generic;

    public class Graph<T> where T : IComparable
    {
        /// <summary>
        /// Duplicate edges are kept as separate entries, while nodes are deduplicated by the
        /// HashSet.
        /// </summary>
        private readonly List<Relationship> _edges = new List<Relationship>();
        private readonly HashSet<T> _nodes = new HashSet<T>();

        public Graph()
        {
        }

        public void AddEdge(T source, T sink)
        {
            _nodes.Add(source);
            _nodes.Add(sink);
            _edges.Add(new Relationship(source, sink));
        }

        public void AddNode(T node)
        {
            _nodes.Add(node);
        }

        public TreeNode<T> CreateTree()
        {
            // On an empty graph TopologicalSort throws before FirstOrDefault runs. With several
            // nodes lacking incoming edges, only the first in HashSet order becomes the root, and
            // nodes not reachable from it are left out.
            return CreateTree(TopologicalSort().FirstOrDefault());
        }

        /// <summary>
        /// Breadth-first walk along outgoing edges. Only the nodes on each path are kept, so a node
        /// reachable by two paths gets a tree node under each parent, and an edge back to a node on
        /// the path, which closes a cycle, is not followed.
        /// </summary>
        public TreeNode<T> CreateTree(T startNode)
        {
            if (!_nodes.Contains(startNode))
            {
                throw new ArgumentException(Resources.Common_AssemblyPathCannotBeEmptyOrNull, "startNode");
            }

            TreeNode<T> root = new TreeNode<T>(startNode);
            Queue<TreeNode<T>> vertices = new Queue<TreeNode<T>>();
            // Runs in lockstep with vertices: each tree node is enqueued together with the set of
            // values on its path from the root, and both are dequeued together.
            Queue<HashSet<T>> paths = new Queue<HashSet<T>>();

            vertices.Enqueue(root);
            paths.Enqueue(new HashSet<T> { startNode });

            while (vertices.Count > 0)
            {
                TreeNode<T> vertex = vertices.Dequeue();
                HashSet<T> path = paths.Dequeue();
                foreach (Relationship e in _edges.Where(edge => edge.Source.Equals(vertex.Value)))
                {
                    if (path.Contains(e.Sink))
                    {
                        continue;
                    }

                    vertices.Enqueue(vertex.Add(e.Sink));
                    // The parent's path is copied rather than shared, so sibling branches do not
                    // see each other's nodes.
                    paths.Enqueue(new HashSet<T>(path) { e.Sink });
                }
            }

            return root;
        }

        public IEnumerable<T> TopologicalSort()
        {
            Queue<T> noPrecedessors = new Queue<T>();
            List<T> sorted = new List<T>();
            List<Relationship> processedEdges = new List<Relationship>();

            // Kahn's ordering: start from nodes with no incoming edge; taking a node marks its
            // outgoing edges processed, and a sink is queued once no unprocessed edge still points
            // to it. For A→B, B→C, A→C: A goes first; after A, B has no pending edge but C still
            // has B→C, so only B is queued; after B, C follows, giving A, B, C.
            foreach (T node in _nodes.Where(node => !HasEdgeWithSink(node, processedEdges)))
            {
                noPrecedessors.Enqueue(node);
            }

            if (noPrecedessors.Count == 0)
            {
                throw new InvalidOperationException(Resources.Common_CycleDetected);
            }

            while (noPrecedessors.Count > 0)
            {
                T vertex = noPrecedessors.Dequeue();
                sorted.Add(vertex);

                foreach (Relationship edge in _edges)
                {
                    if (edge.Source.Equals(vertex))
                    {
                        T e = edge.Sink;
                        processedEdges.Add(edge);

                        // if e has no more incoming edges, add it to noPrecedessors
                        if (!HasEdgeWithSink(e, processedEdges))
                        {
                            noPrecedessors.Enqueue(e);
                        }
                    }
                }
            }

            // Nodes on or behind a cycle never lose their last incoming edge, so they are never
            // queued and the counts differ.
            if (sorted.Count != _nodes.Count)
            {
                throw new InvalidOperationException(Resources.Common_HasEdgeThatWasNotProcessed);
            }

            return sorted;
        }

        private bool HasEdgeWithSink(T e, IEnumerable<Relationship> edges)
        {
            // Relationship does not override Equals, so Except removes processed edges by
            // reference.
            return _edges.Except(edges).Any(r => r.Sink.Equals(e));
        }

        /// <summary>
        ///   An edge in a directed graph from node to node.  
        /// </summary>
        private sealed class Relationship
        {
            private T _source;
            private T _sink;

            public Relationship(T source, T sink)
            {
                Source = source;
                Sink = sink;
            }

            #region Properties

            public T Source
            {
                get { return _source; }
                private set { _source = value; }
            }

            public T Sink
            {
                get { return _sink; }
                private set { _sink = value; }
            }

            #endregion Properties
        }
    }
}
