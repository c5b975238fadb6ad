/*
 * Builds a tree of comparison pairs by walking two carbon object trees side by side. DoCompare
 * asks the comparison provider for a pair for the current two objects, matches their valid
 * children by key, recurses into each match, and adds each child pair into its parent's pair.
 * Children found on only one side are recursed with null for the other side, so the provider must
 * accept a null left or right.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using CarbonComparison;

namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Represents a carbon framework specific logic for recursively performing a comparison between
    /// two carbon framework tree data structures.
    /// </summary>
    public class Comparer
    {
        private readonly IComparisonProvider _comparisonProvider;
        /// <summary>
        /// Either the identification provider's GenerateKey or the object's unique name; it keys
        /// both child dictionaries and picks which right child to remove after a match.
        /// </summary>
        private readonly Func<ICarbonObject, string> _keyGenerator;
        private readonly IIdentificationProvider _identificationProvider;

        private readonly ICarbonObject _left;
        private readonly ICarbonObject _right;

        /// <exception cref="ArgumentNullException"><paramref name="leftContainer"/> is a null valid reference (Nothing in Visual Basic).</exception>
        /// <exception cref="ArgumentNullException"><paramref name="rightContainer"/> is a null valid reference (Nothing in Visual Basic).</exception>
        /// <exception cref="ArgumentNullException"><paramref name="comparisonProvider"/> is a null valid reference (Nothing in Visual Basic).</exception>
        public Comparer(ICarbonObject leftContainer, ICarbonObject rightContainer, IComparisonProvider comparisonProvider, IIdentificationProvider identificationProvider)
        {
            if (leftContainer == null)
            {
                throw new ArgumentNullException("leftContainer");
            }

            if (rightContainer == null)
            {
                throw new ArgumentNullException("rightContainer");
            }

            if (comparisonProvider == null)
            {
                throw new ArgumentNullException("comparisonProvider");
            }

            _comparisonProvider = comparisonProvider;
            _identificationProvider = identificationProvider;
            _left = leftContainer;
            _right = rightContainer;

            // The identification provider is optional; only the comparison provider is required.
            _keyGenerator = _identificationProvider != null ? _identificationProvider.GenerateKey : new Func<ICarbonObject, string>(o => ObjectUniqueNameExtensions.GetUniqueName(o));
        }

        /// <summary>
        /// Performs a comparison using the specified <see cref="IComparisonProvider"/>.
        /// </summary>
        public ICarbonComparisonPair Compare()
        {
            // The root pair gets no parent, so it is only returned; every deeper pair is added to
            // the pair above it.
            return DoCompare(_left, _right, null);
        }

        private ICarbonComparisonPair DoCompare(ICarbonObject left, ICarbonObject right, ICollection<ICarbonComparisonPair> parent)
        {
            ICarbonComparisonPair tuple = _comparisonProvider.Compare(left, right);

            // ToDictionary throws ArgumentException if two valid children on one side produce the
            // same key.
            Dictionary<string, ICarbonObject> leftChildren = left != null ? _comparisonProvider.GetValidChildren(left).ToDictionary(_keyGenerator) : new Dictionary<string, ICarbonObject>();
            Dictionary<string, ICarbonObject> rightChildren = right != null ? _comparisonProvider.GetValidChildren(right).ToDictionary(_keyGenerator) : new Dictionary<string, ICarbonObject>();

            foreach (KeyValuePair<string, ICarbonObject> leftChild in leftChildren)
            {
                ICarbonObject matching;
                if (_identificationProvider != null)
                {
                    // With an identification provider the match is searched for across the whole
                    // right tree from its root, not only among the current right object's
                    // children.
                    matching = _identificationProvider.FindEquivalentObject(leftChild.Value, _right.FindRoot());
                }
                else
                {
                    rightChildren.TryGetValue(leftChild.Key, out matching);
                }

                if (matching != null)
                {
                    // Removing the match leaves in rightChildren only the children with no left
                    // counterpart. Example: left children a, b and right children b, c give pairs
                    // (a, null), (b, b) and then (null, c).
                    rightChildren.Remove(_keyGenerator(matching));
                }

                DoCompare(leftChild.Value, matching, tuple);
            }

            foreach (KeyValuePair<string, ICarbonObject> rightChild in rightChildren)
            {
                DoCompare(null, rightChild.Value, tuple);
            }

            if (parent != null)
            {
                parent.Add(tuple);
            }

            return tuple;
        }
    }
}
