namespace GarbeNix.CarbonFramework
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// Transforms an object tree such that it unlinks any carbon object hierarchy that has been filtered out by a view.
    /// </summary>
    public static class TreeTransformer
    {
        /// <summary>
        /// Transforms the specified source.
        /// </summary>
        /// <param name="source">The source.</param>
        /// <param name="filterProvider">The filter provider.</param>
        /// <exception cref="System.ArgumentNullException"><paramref name="source" />is a null reference.</exception><exception cref="System.ArgumentNullException"><paramref name="filterProvider" />is a null reference.</exception>
        public static void Transform(ICarbonObject source, IFilterProvider filterProvider)
        {
            if (source == null)
            {
                throw new ArgumentNullException("source");
            }

            if (filterProvider == null)
            {
                throw new ArgumentNullException("filterProvider");
            }

            // The method group ShouldInclude binds to two overloads: one taking an object and one
            // taking an object and a property.
            TransformInternal(source, filterProvider.ShouldInclude, filterProvider.ShouldInclude);
        }

        /// <summary>
        /// Transforms the specified source.
        /// </summary>
        /// <param name="source">The source.</param>
        /// <param name="shouldIncludeObject">The should include object.</param>
        /// <param name="shouldIncludeProperty">The should include property.</param>
        /// <exception cref="System.ArgumentNullException"><paramref name="source" />is a null reference.</exception>
        /// <exception cref="System.ArgumentNullException"><paramref name="shouldIncludeObject" />is a null reference.</exception>
        /// <exception cref="System.ArgumentNullException"><paramref name="shouldIncludeProperty" />is a null reference.</exception>
        public static void Transform(ICarbonObject source, Func<ICarbonObject, bool> shouldIncludeObject, Func<ICarbonObject, ICarbonProperty, bool> shouldIncludeProperty)
        {
            if (source == null)
            {
                throw new ArgumentNullException("source");
            }

            if (shouldIncludeObject == null)
            {
                throw new ArgumentNullException("shouldIncludeObject");
            }

            if (shouldIncludeProperty == null)
            {
                throw new ArgumentNullException("shouldIncludeProperty");
            }

            TransformInternal(source, shouldIncludeObject, shouldIncludeProperty);
        }

        /// <summary>
        /// Transforms the specified source.
        /// </summary>
        /// <param name="source">The source.</param>
        /// <param name="includedTypeNames">The included type names.</param>
        public static void Transform(CarbonBrowseObject source, ISet<string> includedTypeNames)
        {
            if (source == null)
            {
                throw new ArgumentNullException("source");
            }

            if (includedTypeNames == null)
            {
                throw new ArgumentNullException("includedTypeNames");
            }

            // The included set holds every object whose type is listed, together with all of its
            // ancestors, so an included leaf keeps the path that leads to it.
            ISet<CarbonBrowseObject> includedObjectSet = new HashSet<CarbonBrowseObject>();

            BuildIncludedObjectSet(source, includedTypeNames, includedObjectSet);

            // The root itself is never tested and always stays; only its descendants can be
            // removed.
            TransformInternal(source, includedObjectSet);
        }

        /// <summary>
        /// Adds the object to set.
        /// </summary>
        /// <param name="carbonObject">The carbon object.</param>
        /// <param name="includedObjects">The included objects.</param>
        private static void AddObjectToSet(CarbonBrowseObject carbonObject, ISet<CarbonBrowseObject> includedObjects)
        {
            var currentObject = carbonObject;

            while (currentObject != null)
            {
                // Add returns false when the object is already present, which ends the upward walk
                // early because its ancestors were added with it. A parent that is not a
                // CarbonBrowseObject also ends the walk.
                currentObject = includedObjects.Add(currentObject) ? currentObject.ObjectParent as CarbonBrowseObject : null;
            }
        }

        /// <summary>
        /// Builds the included object set.
        /// </summary>
        /// <param name="source">The source.</param>
        /// <param name="includedTypeNames">The included type names.</param>
        /// <param name="includedObjects">The included objects.</param>
        private static void BuildIncludedObjectSet(CarbonBrowseObject source, ICollection<string> includedTypeNames, ISet<CarbonBrowseObject> includedObjects)
        {
            foreach (var child in source)
            {
                if (includedTypeNames.Contains(child.ObjectType))
                {
                    AddObjectToSet(child, includedObjects);
                }

                // The walk goes down every branch, including branches with no match, because a
                // listed type can sit under an unlisted parent.
                BuildIncludedObjectSet(child, includedTypeNames, includedObjects);
            }
        }

        /// <summary>
        /// Transforms the specified source.
        /// </summary>
        /// <param name="source">The source.</param>
        /// <param name="shouldIncludeObject">The should include object.</param>
        /// <param name="shouldIncludeProperty">The should include property.</param>
        private static void TransformInternal(ICarbonObject source, Func<ICarbonObject, bool> shouldIncludeObject, Func<ICarbonObject, ICarbonProperty, bool> shouldIncludeProperty)
        {
            // The properties are copied before the query runs, and the query is lazy, so removing
            // properties during the loop does not change the list being enumerated.
            var sourceCopyForPropertyManipulation = new List<ICarbonProperty>(source.Properties).Where(property => !shouldIncludeProperty(source, property));

            foreach (var property in sourceCopyForPropertyManipulation)
            {
                // Properties are removed by their PropertyKey, not by reference.
                source.Properties.Remove(property.PropertyKey);
            }

            // The children are copied first because children are removed from the source while the
            // loop runs.
            var sourceCopyForChildrenManipulation = new List<ICarbonObject>(source);
            foreach (var child in sourceCopyForChildrenManipulation)
            {
                if (!shouldIncludeObject(child))
                {
                    // A child that is removed is not visited, so its whole subtree is dropped
                    // without testing its descendants.
                    source.Remove(child);
                }
                else
                {
                    // The recursion goes as deep as the tree, so a very deep tree can overflow the
                    // stack.
                    TransformInternal(child, shouldIncludeObject, shouldIncludeProperty);
                }
            }
        }

        /// <summary>
        /// Transforms the specified source.
        /// </summary>
        /// <param name="source">The source.</param>
        /// <param name="includedObjects">The included objects.</param>
        private static void TransformInternal(ICollection<CarbonBrowseObject> source, ICollection<CarbonBrowseObject> includedObjects)
        {
            var sourceCopyForChildrenManipulation = new List<CarbonBrowseObject>(source);
            foreach (var child in sourceCopyForChildrenManipulation)
            {
                if (!includedObjects.Contains(child))
                {
                    source.Remove(child);
                }
                else
                {
                    TransformInternal(child, includedObjects);
                }
            }
        }
    }
}
