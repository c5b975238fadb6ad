/*
 * Pairs the properties or references of two carbon objects by their key string, so that each key
 * present on either side yields one comparison pair. The public methods check their arguments at
 * call time and hand the two sequences to one generic matcher, which is an iterator and so does
 * nothing until the result is enumerated. The second property overload lets the caller filter both
 * sides and build the pair objects.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.CarbonFramework;

namespace CarbonComparison
{
    internal static class ObjectComparer
    {
        #region Public Methods

        public static IEnumerable<ICarbonPropertyComparisonPair> GetPropertyComparisons(ICarbonObject leftObject, ICarbonObject rightObject)
        {
            if (leftObject == null)
                throw new ArgumentNullException("leftObject");

            if (rightObject == null)
                throw new ArgumentNullException("rightObject");

            return ComparePropertiesWith(
                leftObject.Properties, 
                rightObject.Properties,
                property => property.PropertyKey,
                (leftProperty, rightProperty) => new PropertyComparisonPair(leftProperty, rightProperty)
                );
        }

        public static IEnumerable<ICarbonPropertyComparisonPair> GetPropertyComparisons(
            ICarbonObject leftObject, 
            ICarbonObject rightObject, 
            Func<ICarbonObject, ICarbonProperty, bool> predicate, 
            Func<ICarbonProperty, ICarbonProperty, PropertyComparisonPair> createPair
            )
        {
            if (leftObject == null)
                throw new ArgumentNullException("leftObject");

            if (rightObject == null)
                throw new ArgumentNullException("rightObject");

            if (createPair == null)
                throw new ArgumentNullException("createPair");
            
            // The same predicate filters both sides and receives the object that owns each
            // property as its object argument; a null predicate fails only once the result
            // is enumerated.
            return ComparePropertiesWith(
                leftObject.Properties.Where(property => predicate(leftObject, property)),
                rightObject.Properties.Where(property => predicate(rightObject, property)), 
                property => property.PropertyKey,
                createPair
                );
        }

        public static IEnumerable<ICarbonReferenceComparisonPair> GetReferenceComparisons(
            ICarbonObject leftObject, 
            ICarbonObject rightObject
            )
        {
            if (leftObject == null)
                throw new ArgumentNullException("leftObject");

            if (rightObject == null)
                throw new ArgumentNullException("rightObject");

            return ComparePropertiesWith(
                leftObject.References, 
                rightObject.References, 
                reference => reference.ReferenceKey,
                (left, right) => new CarbonReferenceComparisonPair(left, right)
                );
        }

        #endregion

        #region Private Methods

        private static IEnumerable<TPair> ComparePropertiesWith<TProperty, TPair>(IEnumerable<TProperty> leftProperties, IEnumerable<TProperty> rightProperties, Func<TProperty, string> propertyKey, Func<TProperty, TProperty, TPair> createPair)
        {
            // Indexes the left side by key. Two left items with the same key make ToDictionary
            // throw, and this happens on the first enumeration step, not at call time.
            var propertiesFound = leftProperties.ToDictionary(propertyKey);

            foreach(var property in rightProperties)
            {
                TProperty lastValue;

                // A right item whose key is also on the left yields a pair holding both items, in
                // right-side order.
                if (propertiesFound.TryGetValue(propertyKey(property), out lastValue))
                {
                    yield return createPair(lastValue, property);
                    // Dropping the matched key leaves only left-only items for the final loop. If
                    // the right side repeats a key, its later copies no longer match and are
                    // yielded as right-only.
                    propertiesFound.Remove(propertyKey(property));
                    continue;
                }

                // A right-only item pairs with default(TProperty), which is null for reference
                // types.
                yield return createPair(default(TProperty), property);
            }

            // Leftover left items follow with a default right side, in dictionary order. For
            // example, left keys A,B and right keys B,C give (B,B), (null,C), (A,null).
            foreach (var createdPair in from lastProperty in propertiesFound select createPair(lastProperty.Value, default(TProperty)))
                yield return createdPair;
        }
        #endregion
    }
}
