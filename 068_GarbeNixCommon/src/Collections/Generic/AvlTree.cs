/*
 * Keeps key/value pairs in a self-balancing binary search tree ordered by an IComparer, where each
 * node's Balance is its left subtree height minus its right subtree height. Insert and Delete walk
 * down from _root by comparison and relink nodes. They then climb Parent links through
 * AdjustBalanceAfterInsert or AdjustBalance, which call the four rotations when a Balance reaches
 * 2 or -2. Find walks the same search path under a read lock, while Insert, Delete and Clear take
 * the write lock, and each lock attempt throws if it does not succeed within the configured
 * timeout. Enumeration yields values in ascending key order by an in-order walk over Parent links,
 * without taking the lock.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Threading;

namespace GarbeNix.Common.Collections.Generic
{
    public class AvlTree<TKey, TValue> : IEnumerable<TValue>, IDisposable
    {
        /// <summary>
        /// Shared by Find (read) and Insert, Delete and Clear (write); Dispose releases it, after
        /// which lock calls on it throw ObjectDisposedException.
        /// </summary>
        private readonly ReaderWriterLockSlim _lock = new ReaderWriterLockSlim();
        private readonly IComparer<TKey> _comparer;

        /// <summary>
        /// Milliseconds each TryEnter call waits before the operation gives up and throws; -1 makes
        /// the wait unbounded.
        /// </summary>
        private readonly int _timeout;
        /// <summary>
        /// Null while the tree is empty; Delete and every rotation replace it whenever the top node
        /// of the tree changes.
        /// </summary>
        private Node _root;

        /// <summary>
        /// A null comparer is rejected here, so no later call checks it; timeout is passed
        /// unchanged to every lock attempt.
        /// </summary>
        public AvlTree(IComparer<TKey> comparer, int timeout)
        {
            if (comparer == null)
                throw new ArgumentNullException("comparer");

            _comparer = comparer;
            _timeout = timeout;
        }

        /// <summary>
        /// Uses the key type's default ordering and a one-second lock timeout.
        /// </summary>
        public AvlTree()
            : this(Comparer<TKey>.Default, 1000)
        {
        }

        public void Clear()
        {
            if (!_lock.TryEnterWriteLock(_timeout))
                throw new ThreadStateException("Timeout acquiring lock.");

            // Dropping _root detaches every node at once; an enumerator created earlier holds its
            // own root reference and still walks the old nodes.
            _root = null;

            _lock.ExitWriteLock();
        }

        /// <summary>
        /// Returns true when a node with an equal key was found and unlinked, and false when the
        /// search ran off the tree; the finally block releases the lock on both paths.
        /// </summary>
        public bool Delete(TKey key)
        {
            if (!_lock.TryEnterWriteLock(_timeout))
                throw new ApplicationException("Timeout acquiring lock.");

            Node p = _root;
            try
            {
                while (p != null)
                {
                    if (_comparer.Compare(key, p.Key) < 0)
                    {
                        p = p.Left;
                    }
                    else if (_comparer.Compare(key, p.Key) > 0)
                    {
                        p = p.Right;
                    }
                    else
                    {
                        // The node has no children, one child, or two children; each case ends by
                        // rebalancing from the lowest node whose subtree got shorter.
                        Node left = p.Left;
                        Node right = p.Right;

                        if (left == null)
                        {
                            if (right == null)
                            {
                                if (p == _root)
                                    _root = null;
                                else
                                {
                                    Node pp = p.Parent;
                                    if (pp.Left == p)
                                    {
                                        pp.Left = null;
                                        // The parent's left side lost a level, so its balance
                                        // drops by one; removing a right leaf raises it by one
                                        // instead.
                                        AdjustBalance(pp, -1);
                                    }
                                    else
                                    {
                                        pp.Right = null;
                                        AdjustBalance(pp, 1);
                                    }
                                }
                            }
                            else
                            {
                                // Under the balance rule a lone child must be a leaf, so p takes
                                // over its contents and ends with Balance 0; adding 0 then lets
                                // AdjustBalance see that zero and pass the height loss up to p's
                                // parent.
                                Copy(p, right);
                                AdjustBalance(p, 0);
                            }
                        }
                        else if (right == null)
                        {
                            // Mirror of the lone right child case.
                            Copy(p, left);
                            AdjustBalance(p, 0);
                        }
                        else
                        {
                            // With two children, the in-order successor (the smallest key in the
                            // right subtree) takes p's place, so key order is kept.
                            Node successor = right;

                            // Here the right child itself is the successor: it keeps its own right
                            // subtree and adopts p's left subtree, parent and balance. The right
                            // side is now one level shorter, so AdjustBalance adds 1 at the
                            // successor.
                            if (successor.Left == null)
                            {
                                Node pp = p.Parent;

                                successor.Parent = pp;
                                successor.Left = left;
                                successor.Balance = p.Balance;

                                if (left != null)
                                    left.Parent = successor;

                                if (p == _root)
                                    _root = successor;
                                else
                                {
                                    if (pp.Left == p)
                                        pp.Left = successor;
                                    else
                                        pp.Right = successor;
                                }

                                AdjustBalance(successor, 1);
                            }
                            else
                            {
                                // The leftmost node has no left child, so it can be cut out by
                                // lifting its right child sr into its place under ps.
                                while (successor.Left != null)
                                {
                                    successor = successor.Left;
                                }

                                Node pp = p.Parent;
                                Node ps = successor.Parent;
                                Node sr = successor.Right;

                                if (ps.Left == successor)
                                    ps.Left = sr;
                                else
                                    ps.Right = sr;

                                if (sr != null)
                                    sr.Parent = ps;

                                // The successor then takes over p's parent, both subtrees and
                                // balance, and p is no longer referenced by the tree.
                                successor.Parent = pp;
                                successor.Left = left;
                                successor.Balance = p.Balance;
                                successor.Right = right;

                                right.Parent = successor;

                                if (left != null)
                                    left.Parent = successor;

                                if (p == _root)
                                    _root = successor;
                                else
                                {
                                    if (pp.Left == p)
                                        pp.Left = successor;
                                    else
                                        pp.Right = successor;
                                }

                                // Rebalancing starts at ps, whose left subtree lost a level, hence
                                // -1. For example, if ps had Balance 0 it becomes -1, and the loop
                                // stops because the height of ps is unchanged.
                                AdjustBalance(ps, -1);
                            }
                        }
                        return true;
                    }
                }
            }
            finally
            {
                _lock.ExitWriteLock();
            }
            // Reached only when no key matched; the finally block has already released the lock.
            return false;
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        public TValue Find(TKey value)
        {
            // Wraps the key in a closure that compares it against each visited node key, so the
            // configured comparer's sign drives the descent.
            return Find(compare => _comparer.Compare(value, compare));
        }

        /// <summary>
        /// compareTo receives a node key and must return a negative value to go left, a positive
        /// value to go right and zero for a match, consistent with the tree's ordering.
        /// </summary>
        public TValue Find(Func<TKey, int> compareTo)
        {
            if (compareTo == null)
                throw new ArgumentNullException("compareTo");

            if (!_lock.TryEnterReadLock(_timeout))
                throw new ApplicationException("Timeout acquiring lock.");

            try
            {
                Node p = _root;
                while (p != null)
                {
                    var compared = compareTo(p.Key);

                    if (compared < 0)
                    {
                        p = p.Left;
                    }
                    else if (compared > 0)
                    {
                        p = p.Right;
                    }
                    else
                    {
                        return p.Value;
                    }
                }
            }
            finally
            {
                // Releasing in finally covers the early return on a match and an exception thrown
                // by compareTo.
                _lock.ExitReadLock();
            }
            // A miss returns default(TValue), which cannot be told apart from a stored default
            // value.
            return default(TValue);
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        public IEnumerator<TValue> GetEnumerator()
        {
            // Captures the current root; the walk then follows the live nodes without taking
            // _lock.
            return new Enumerator(_root);
        }

        public void Insert(TKey key, TValue value)
        {
            if (!_lock.TryEnterWriteLock(_timeout))
                throw new ApplicationException("Timeout acquiring lock.");

            try
            {
                if (_root == null)
                {
                    // The first node becomes the root with Balance 0, and there is nothing to
                    // rebalance.
                    _root = new Node {Key = key, Value = value, Parent = null};
                }
                else
                {
                    Node node = _root;
                    while (node != null)
                    {
                        int result = _comparer.Compare(key, node.Key);
                        if (result < 0)
                        {
                            Node left = node.Left;
                            if (left == null)
                            {
                                Node parent = node;
                                Node child = new Node {Key = key, Value = value, Parent = node};
                                parent.Left = child;
                                // A new left leaf makes its parent one level heavier on the left,
                                // hence +1; a right leaf passes -1. For example, a parent at -1
                                // receiving a left leaf goes to 0, and rebalancing stops there.
                                AdjustBalanceAfterInsert(node, 1);
                                return;
                            }
                            node = left;
                        }
                        else if (result > 0)
                        {
                            Node right = node.Right;
                            if (right == null)
                            {
                                Node parent = node;
                                Node child = new Node {Key = key, Value = value, Parent = node};
                                parent.Right = child;
                                AdjustBalanceAfterInsert(node, -1);
                                return;
                            }
                            node = right;
                        }
                        else
                        {
                            // An equal key replaces the stored value in place, and the structure
                            // is not changed.
                            node.Value = value;
                            return;
                        }
                    }
                }
            }
            finally
            {
                _lock.ExitWriteLock();
            }
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing && _lock != null)
            {
                _lock.Dispose();
            }
        }

        /// <summary>
        /// Overwrites t with source's balance, key, value and children, and points those children's
        /// Parent at t. t keeps its own Parent link and takes source's place, leaving source
        /// detached from the tree.
        /// </summary>
        private static void Copy(Node t, Node source)
        {
            Node left = source.Left;
            Node right = source.Right;

            t.Balance = source.Balance;
            t.Key = source.Key;
            t.Value = source.Value;
            t.Left = left;
            t.Right = right;

            if (left != null)
                left.Parent = t;

            if (right != null)
                right.Parent = t;
        }

        // Re-balance the tree after deleting a node.
        private void AdjustBalance(Node node, int addend)
        {
            Node parent;

            // addend is the change to node's Balance: -1 when its left subtree shrank, +1 when its
            // right subtree shrank. The loop keeps climbing only while subtree heights keep
            // dropping.
            while (node != null)
            {
                int sum = node.Balance + addend;
                node.Balance = sum;

                addend = sum;
                // A sum of 2 means the left side is two levels taller. A left child with Balance 0
                // or 1 is fixed by the single rotation, and a right-leaning left child by the
                // double rotation.
                if (addend == 2)
                {
                    if (node.Left.Balance >= 0)
                    {
                        node = RotateLeftLeft(node);
                        // If the left child had Balance 0, the new subtree root ends at -1 and the
                        // subtree keeps its old height, so no ancestor changes and the loop stops.
                        if (node.Balance == -1)
                            break;
                    }
                    else
                        node = RotateLeftRight(node);
                }
                else if (addend == -2)
                {
                    if (node.Right.Balance <= 0)
                    {
                        node = RotateRightRight(node);
                        if (node.Balance == 1)
                            break;
                    }
                    else
                        node = RotateRightLeft(node);
                }
                else if (addend != 0)
                {
                    // A result of 1 or -1 means the node was even before and its taller side still
                    // sets its height, so the height loss ends here.
                    break;
                }

                // Zero, reached directly or after a rotation, means this subtree is one level
                // shorter. After a rotation, node is the new subtree root, so its Parent is the
                // original parent, which gets -1 if node is its left child and +1 if its right.
                parent = node.Parent;
                if (parent != null)
                    addend = parent.Left == node ? -1 : 1;

                node = parent;
            }
        }

        // Re-balance the tree after inserting a node.
        private void AdjustBalanceAfterInsert(Node node, int addend)
        {
            Node parent;

            // addend is +1 when the subtree on node's left grew and -1 when its right grew; the
            // loop climbs while heights keep growing.
            while (node != null)
            {
                int sum = node.Balance + addend;
                node.Balance = sum;

                addend = sum;
                // Zero means the new leaf filled the shorter side, so this subtree's height is
                // unchanged and no ancestor needs updating.
                if (addend == 0)
                    break;

                // A left child leaning left (1) is fixed by the single rotation, and one leaning
                // right by the double rotation. Either way the subtree returns to its height from
                // before the insert, so the loop ends.
                if (addend == 2)
                {
                    if (node.Left.Balance == 1)
                        RotateLeftLeft(node);
                    else
                        RotateLeftRight(node);
                    break;
                }

                // Mirror of the case above for a right side that is two levels taller.
                if (addend == -2)
                {
                    if (node.Right.Balance == -1)
                        RotateRightRight(node);
                    else
                        RotateRightLeft(node);
                    break;
                }
                // Balance is 1 or -1 here: this subtree grew by one level, so the parent's Balance
                // must change too.
                parent = node.Parent;
                if (parent != null)
                    addend = parent.Left == node ? 1 : -1;

                node = parent;
            }
        }

        private Node RotateRightRight(Node node)
        {
            // Lifts right above node: node takes right's left subtree as its new right, and right
            // takes node's former place under nodeParent or at _root. Returns the new subtree
            // root.
            Node right = node.Right;
            Node rightLeft = right.Left;
            Node nodeParent = node.Parent;

            right.Parent = nodeParent;
            right.Left = node;
            node.Right = rightLeft;
            node.Parent = right;

            if (rightLeft != null)
                rightLeft.Parent = node;

            if (node == _root)
                _root = right;
            else if (nodeParent.Right == node)
                nodeParent.Right = right;
            else
                nodeParent.Left = right;

            // After an insert, right was -1, so right +1 and node = -right give 0 and 0. During a
            // delete, right may be 0, giving right 1 and node -1, and the subtree keeps its
            // height.
            Node n = right;
            int balance = n.Balance;
            n.Balance = balance + 1;

            node.Balance = -right.Balance;
            return right;
        }

        private Node RotateRightLeft(Node node)
        {
            // Double rotation for a node at -2 whose right child leans left: rightLeft becomes the
            // subtree root with node on its left and right on its right, and rightLeft's two
            // subtrees are split between them.
            Node right = node.Right;
            Node rightLeft = right.Left;
            Node nodeParent = node.Parent;
            Node rightLeftRight = rightLeft.Right;
            Node rightLeftLeft = rightLeft.Left;

            rightLeft.Parent = nodeParent;
            node.Right = rightLeftLeft;
            right.Left = rightLeftRight;
            rightLeft.Right = right;
            rightLeft.Left = node;
            right.Parent = rightLeft;
            node.Parent = rightLeft;

            if (rightLeftLeft != null)
                rightLeftLeft.Parent = node;

            if (rightLeftRight != null)
                rightLeftRight.Parent = right;

            if (node == _root)
                _root = rightLeft;
            else if (nodeParent.Right == node)
                nodeParent.Right = rightLeft;
            else
                nodeParent.Left = rightLeft;

            // rightLeft at 1 means its left part, which now goes under node, was the taller one,
            // so node becomes even and right, which gets the shorter part, leans right. A
            // rightLeft at -1 is the mirror case. rightLeft always ends at 0.
            if (rightLeft.Balance == 1)
            {
                node.Balance = 0;
                right.Balance = -1;
            }
            else if (rightLeft.Balance == 0)
            {
                node.Balance = 0;
                right.Balance = 0;
            }
            else
            {
                node.Balance = 1;
                right.Balance = 0;
            }
            rightLeft.Balance = 0;
            return rightLeft;
        }

        private Node RotateLeftLeft(Node node)
        {
            // Mirror of RotateRightRight: left is lifted above node, and node takes left's right
            // subtree as its new left.
            Node left = node.Left;
            Node leftRight = left.Right;
            Node nodeParent = node.Parent;

            left.Parent = nodeParent;
            left.Right = node;
            node.Left = leftRight;
            node.Parent = left;

            if (leftRight != null)
                leftRight.Parent = node;

            if (node == _root)
                _root = left;
            else if (nodeParent.Left == node)
                nodeParent.Left = left;
            else
                nodeParent.Right = left;

            // After an insert, left was 1, so both nodes end at 0. During a delete, left at 0
            // yields left -1 and node 1, which AdjustBalance checks to stop.
            Node n = left;
            int balance = n.Balance;
            n.Balance = balance - 1;
            node.Balance = -left.Balance;
            return left;
        }

        private Node RotateLeftRight(Node node)
        {
            // Mirror of RotateRightLeft: leftRight becomes the subtree root with left on its left
            // and node on its right.
            Node left = node.Left;
            Node leftRight = left.Right;
            Node nodeParent = node.Parent;
            Node leftRightLeft = leftRight.Left;
            Node leftRightRight = leftRight.Right;

            leftRight.Parent = nodeParent;
            node.Left = leftRightRight;
            left.Right = leftRightLeft;
            leftRight.Left = left;
            leftRight.Right = node;
            left.Parent = leftRight;
            node.Parent = leftRight;

            if (leftRightRight != null)
                leftRightRight.Parent = node;

            if (leftRightLeft != null)
                leftRightLeft.Parent = left;

            if (node == _root)
                _root = leftRight;
            else if (nodeParent.Left == node)
                nodeParent.Left = leftRight;
            else
                nodeParent.Right = leftRight;

            // Same table as RotateRightLeft with the signs flipped: leftRight at -1 means its
            // right part, moved under node, was taller, so node becomes even and left becomes 1.
            if (leftRight.Balance == -1)
            {
                node.Balance = 0;
                left.Balance = 1;
            }
            else if (leftRight.Balance == 0)
            {
                node.Balance = 0;
                left.Balance = 0;
            }
            else
            {
                node.Balance = -1;
                left.Balance = 0;
            }
            leftRight.Balance = 0;
            return leftRight;
        }

        /// <summary>
        /// In-order walk that yields values by ascending key and uses Parent links instead of a
        /// stack. Right means descend to the leftmost node of _subRight next, Parent means climb to
        /// the next ancestor entered from its left, and End means finished.
        /// </summary>
        private sealed class Enumerator : IEnumerator<TValue>
        {
            private enum Action
            {
                Parent,
                Right,
                End,
            }

            private readonly Node _root;
            private Action _currentAction;
            private Node _currentNode;
            private Node _subRight;

            public Enumerator(Node root)
            {
                _subRight = _root = root;
                // An empty tree starts in End, so the first MoveNext returns false.
                _currentAction = (root == null) ? Action.End : Action.Right;
            }

            public TValue Current
            {
                get
                {
                    // Valid only after MoveNext has returned true; before that, _currentNode is
                    // null.
                    return _currentNode.Value;
                }
            }

            object IEnumerator.Current
            {
                get { return Current; }
            }

            public void Dispose()
            { /* do nothing really */
            }

            public bool MoveNext()
            {
                // For a root 2 with children 1 and 3: Right descends to 1; Parent climbs from the
                // left, yields 2 and sets _subRight to 3; Right yields 3; Parent climbs past 2
                // from the right, reaches the root's null Parent and returns false.
                switch (_currentAction)
                {
                    case Action.Right:
                        _currentNode = _subRight;
                        while (_currentNode.Left != null)
                        {
                            _currentNode = _currentNode.Left;
                        }

                        _subRight = _currentNode.Right;
                        // The next value is the leftmost node of the right subtree if one exists,
                        // and otherwise the first ancestor entered from its left side.
                        _currentAction = _subRight == null ? Action.Parent : Action.Right;

                        return true;
                    case Action.Parent:
                        while (_currentNode.Parent != null)
                        {
                            Node pn = _currentNode;
                            _currentNode = _currentNode.Parent;

                            if (_currentNode.Left == pn)
                            {
                                // Came up from the left, so visit the parent, then its right subtree
                                _subRight = _currentNode.Right;
                                _currentAction = _subRight == null ? Action.Parent : Action.Right;

                                return true;
                            }

                            // Came up from the right, keep walking up
                        }

                        // Leaving the root from its right side means every node has been visited.
                        _currentAction = Action.End;
                        return false;

                    default:
                        // End stays terminal until Reset.
                        return false;
                }
            }

            public void Reset()
            {
                // Restarts from the root captured at construction, not from the tree's current
                // root.
                _subRight = _root;
                _currentAction = _root == null ? Action.End : Action.Right;
            }
        }

        /// <summary>
        /// Parent links let Delete, the rebalancing loops and the enumerator move upward. Balance
        /// is left height minus right height and stays within -1 to 1 after each public call
        /// returns.
        /// </summary>
        private sealed class Node
        {
            public Node Left;
            public Node Parent;
            public Node Right;

            // The balance factor of the node.
            public int Balance { get; set; }

            // Gets or sets the node's key.
            public TKey Key { get; set; }

            // Gets or sets the node's value.
            public TValue Value { get; set; }
        }
    }
}
