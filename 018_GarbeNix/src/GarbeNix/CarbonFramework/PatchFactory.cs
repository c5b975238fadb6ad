/*
 * Produces a CarbonPatchObject tree that describes how to turn the left carbon object hierarchy
 * into the right one. Create first checks the license, then the three-argument ComparePairs
 * recursively builds a tree of comparison pairs, matching children on the two sides by unique
 * name. FromContainer then converts that tree by dispatching on each pair's ExclusiveState to a
 * remove, add, change or none builder, and those builders call FromContainer again on every child
 * pair.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using CarbonComparison;
using GarbeNix.Common.Helper;
using GarbeNix.Common.SoftSecure.Client;

namespace GarbeNix.CarbonFramework
{
    /// <summary>
    /// Provides methods for creating carbon patches.
    /// </summary>
    public static class PatchFactory
    {
        #region methods

        /// <summary>
        /// Creates a carbon patch between the two carbon objects.
        /// </summary>
        /// <param name="left">The left object in the patch operation.</param>
        /// <param name="right">The right object in the patch operation.</param>
        /// <returns>The carbon patch between the specified objects.</returns>
        public static CarbonPatchObject Create(ICarbonObject left, ICarbonObject right)
        {
            if (left == null)
                throw new ArgumentNullException("left");

            if (right == null)
                throw new ArgumentNullException("right");

            // The license check runs before any comparison, so an unlicensed call fails without
            // comparing anything.
            ClientLicenseManager.ThrowIfNoApplicationCodeLicensed(true);

            // The root call passes no parent collection, so the root pair is returned rather than
            // added to a parent.
            return FromContainer(ComparePairs(left, right, null));
        }

        /// <summary>
        /// This builds the pair for these two objects and, when a right object exists, recurses
        /// into the children with that pair as their parent collection. It then adds the finished
        /// pair to the caller's collection.
        /// </summary>
        private static ICarbonComparisonPair ComparePairs(ICarbonObject leftObject, ICarbonObject rightObject, ICollection<ICarbonComparisonPair> pairs)
        {
            var container = ComparePairs(leftObject, rightObject);

            // With no right object, the pair is left-only and its children are not visited.
            if (rightObject != null)
            {
                // Carbon objects enumerate their children; a missing left side contributes no
                // children, so every right child ends up in the leftover pass.
                var leftChildren      = leftObject ?? Enumerable.Empty<ICarbonObject>();
                var rightChildrenDict = ((Func<IEnumerable<ICarbonObject>, Dictionary<string, ICarbonObject>>)((IEnumerable<ICarbonObject> rightChildren) =>
                {
                    try
                    {
                        // ToDictionary throws ArgumentException when two right children share a
                        // unique name, and that exception is turned into a more descriptive error
                        // below.
                        return rightChildren.ToDictionary(x => ObjectUniqueNameExtensions.GetUniqueName(x));
                    }
                    catch (ArgumentException argEx)
                    {
                        var dupePaths = ((Func<HashSet<string>>)(() =>
                        {
                            var duplicates = new HashSet<string>();
                            var foundItems = new HashSet<string>();

                            // Every object path seen more than once among the right children is
                            // collected for the message.
                            foreach (var item in rightChildren)
                            {
                                var objectPath = item.GetObjectPath();

                                if (!foundItems.Add(objectPath))
                                    duplicates.Add(objectPath);
                            }

                            return duplicates;

                        }))();

                        // Duplicate paths are joined with commas, so the paths /A/x and /A/y
                        // become "/A/x,/A/y".
                        var sb    = new System.Text.StringBuilder();
                        var first = true;

                        foreach (var path in dupePaths)
                        {
                            if (!first)
                                sb.Append(",");

                            sb.Append(path);
                            first = false;
                        }

                        // The original ArgumentException is kept as the inner exception.
                        throw new InvalidOperationException("Duplicate child paths were detected while creating a carbon patch: " + sb, argEx);
                    }

                }))(rightObject);

                foreach (var leftChild in leftChildren)
                {
                    ICarbonObject rightChild;

                    // A left child with no match leaves rightChild null, and the recursive call
                    // then yields a left-only pair. A matched entry is removed so that only
                    // unmatched right children remain afterwards.
                    if (rightChildrenDict.TryGetValue(ObjectUniqueNameExtensions.GetUniqueName(leftChild), out rightChild))
                        rightChildrenDict.Remove(ObjectUniqueNameExtensions.GetUniqueName(rightChild));

                    ComparePairs(leftChild, rightChild, container);
                }
                
                // The remaining right children had no left counterpart and are paired with null,
                // which makes them right-only; they come after all left-ordered children.
                rightChildrenDict.Values.Each((x =>
                {
                    ComparePairs(null, x, container);
                }));
            }

            if (pairs != null)
                pairs.Add(container);

            return container;
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1", Justification = "False positive.")]
        private static ICarbonComparisonPair ComparePairs(ICarbonObject leftObject, ICarbonObject rightObject)
        {
            // If only one side is present, the result is a one-sided pair; property and reference
            // comparisons run only when both sides exist.
            if (leftObject == null)
                return ObjectComparisonPair.CreateFromRight(rightObject);

            if (rightObject == null)
                return ObjectComparisonPair.CreateFromLeft(leftObject);

            var properties = ObjectComparer.GetPropertyComparisons(leftObject, rightObject);
            var references = ObjectComparer.GetReferenceComparisons(leftObject, rightObject);
            var pair       = new ObjectComparisonPair(leftObject, rightObject, properties, references);

            return pair;
        }

        private static CarbonPatchObject CreateExclusiveNoneStatePatch(ICarbonComparisonPair pair)
        {
            // Pairs whose State is Equal produce no patch, so unchanged subtrees drop out of the
            // result.
            if (pair.State == PairState.Equal)
                return null;

            var patch = CarbonPatchObject.None(pair.RightObject);

            // Child patches are gathered, and nulls from equal children are discarded.
            pair
                .Select(FromContainer)
                .Where(x => (x != null))
                .Each(patch.Add);

            return patch;
        }

        private static CarbonPatchObject CreateExclusiveNotEqualStatePatch(ICarbonComparisonPair pair)
        {
            var patch = CarbonPatchObject.Change(pair.RightObject);

            // Properties that are equal are skipped. Removals carry the left property, while
            // additions and changes carry the right property's value.
            foreach (var x in pair.Properties.Where(x => (x.State != PairState.Equal)))
            {
                switch (x.State)
                {
                    case PairState.LeftOnly:
                        patch.Properties.Add(CarbonPatchProperty.Remove(x.LeftProperty));
                        break;

                    case PairState.RightOnly:
                        patch.Properties.Add(CarbonPatchProperty.Add(x.RightProperty));
                        break;

                    case PairState.NotEqual:
                        patch.Properties.Add(CarbonPatchProperty.Change(x.RightProperty));
                        break;
                }
            }

            // References follow the same mapping as properties.
            foreach (var x in pair.References.Where(x => (x.State != PairState.Equal)))
            {
                switch (x.State)
                {
                    case PairState.LeftOnly:
                        patch.References.Add(CarbonPatchReference.Remove(x.LeftReference));
                        break;

                    case PairState.RightOnly:
                        patch.References.Add(CarbonPatchReference.Add(x.RightReference));
                        break;

                    case PairState.NotEqual:
                        patch.References.Add(CarbonPatchReference.Change(x.RightReference));
                        break;
                }
            }

            pair
                .Select(FromContainer)
                .Where(x => (x != null))
                .Each(patch.Add);

            return patch;
        }

        private static CarbonPatchObject FromContainer(ICarbonComparisonPair pair)
        {
            // A left-only pair becomes a single Remove patch with no child recursion. Equal pairs
            // and any other states fall through to the none-state builder.
            switch (pair.ExclusiveState)
            {
                case PairState.LeftOnly:
                    return CarbonPatchObject.Remove(pair.LeftObject);

                case PairState.RightOnly:
                    return CreateExclusiveRightOnlyStatePatch(pair);

                case PairState.NotEqual:
                    return CreateExclusiveNotEqualStatePatch(pair);

                default:
                    return CreateExclusiveNoneStatePatch(pair);
            }
        }

        private static CarbonPatchObject CreateExclusiveRightOnlyStatePatch(ICarbonComparisonPair pair)
        {
            // Every property and reference of the right object is recorded as an addition, and
            // then each child pair is converted. Unlike the other builders, this one does not
            // filter out null child patches.
            var patch = CarbonPatchObject.Add(pair.RightObject);

            pair
                .RightObject
                .Properties
                .Select(CarbonPatchProperty.Add)
                .Each(patch.Properties.Add);

            pair.RightObject.References.Select(CarbonPatchReference.Add).Each(patch.References.Add);
            pair.Each(x => patch.Add(FromContainer(x)));

            return patch;
        }

        #endregion
    }
}
