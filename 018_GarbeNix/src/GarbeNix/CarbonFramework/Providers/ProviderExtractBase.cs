namespace GarbeNix.CarbonFramework.Providers
{
    #region Using Directives

    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Linq;
    using CarbonComparison;
    using log4net;

    #endregion

    /// <summary>
    /// Base implementation for a carbon provider.
    /// Most of the interface processing will involve the use of this base.
    /// </summary>
    /// <remarks>
    /// This type is responsible for driving an extract or load operation.
    /// </remarks>
    public abstract class ProviderExtractBase
    {
        /// <summary>
        /// A single static logger is shared by all derived providers. It is named after this base
        /// type, not after the concrete provider.
        /// </summary>
        private static readonly ILog log = LogManager.GetLogger("ProviderExtractBase");

        /// <summary>
        /// Gets the logger.
        /// </summary>
        protected static ILog Logger
        {
            get
            {
                return log;
            }
        }

        /// <summary>
        /// Loads an object.
        /// </summary>
        /// <typeparam name="T">The type of the original object.</typeparam>
        /// <param name="sourceObject">The object to be processed.</param>
        /// <param name="carbonObject">The object to be loaded.</param>
        /// <param name="converter">The converting function.</param>
        /// <param name="filterProvider"></param>
        /// <param name="reporter">The progress reporter.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        /// <param name="itemIndex">Index of the item.</param>
        /// <param name="itemsCount">The items count.</param>
        public static void LoadObject<T>(T sourceObject, ICarbonObject carbonObject, CarbonConverter<T> converter, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            if (converter == null)
            {
                throw new ArgumentNullException("converter");
            }

            if (referenceResolver == null)
            {
                throw new ArgumentNullException("referenceResolver");
            }

            // convert the object
            converter(sourceObject, carbonObject, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);

            // map the source object to the carbon object
            referenceResolver.AddObjectLink(sourceObject, carbonObject);
        }

        /// <summary>
        /// Adds dynamic collection nodes to the object graph.
        /// </summary>
        /// <remarks>
        /// This method is used to add child nodes for each member found in the collection.
        /// </remarks>
        /// <typeparam name="T">The member type. This method will only look for collection members that are of a certain type.</typeparam>
        /// <param name="originalObject">The collection to be read.</param>
        /// <param name="parent">The parent node.</param>
        /// <param name="list">The output children list.</param>
        /// <param name="nameProvider">A delegate used to extract the name of the nested object.</param>
        /// <param name="excludedTypeNames">The set of type names that are excluded from processing (terminal-nodes).</param>
        /// <param name="childLoader">A child loader.</param>
        protected static void AddDynamicCollectionNodes<T>(ICollection originalObject, DynamicCarbonObjectNode parent, IList<DynamicCarbonObjectNode> list, Func<T, string> nameProvider, ISet<string> excludedTypeNames, DynamicObjectReader<T> childLoader)
        {
            // OfType keeps only non-null elements that are T and silently drops the others. The
            // predicate includes everything.
            AddDynamicCollectionNodes(originalObject.OfType<T>(), parent, list, nameProvider, excludedTypeNames, childLoader, c => true);
        }

        /// <summary>
        /// Adds dynamic collection nodes to the object graph.
        /// </summary>
        /// <remarks>
        /// This method is used to add child nodes for each member found in the collection. Use the <c>include</c>
        /// predicate to determine if the member is added to the graph.
        /// </remarks>
        /// <typeparam name="T">The member type. This method will only look for collection members that are of a certain type.</typeparam>
        /// <param name="originalObject">The collection to be read.</param>
        /// <param name="parent">The parent node.</param>
        /// <param name="list">The output children list.</param>
        /// <param name="nameProvider">A delegate used to extract the name of the nested object.</param>
        /// <param name="excludedTypeNames">The set of type names that are excluded from processing (terminal-nodes).</param>
        /// <param name="childLoader">A child loader.</param>
        /// <param name="include">The include predicate.</param>
        protected static void AddDynamicCollectionNodes<T>(ICollection originalObject, DynamicCarbonObjectNode parent, IList<DynamicCarbonObjectNode> list, Func<T, string> nameProvider, ISet<string> excludedTypeNames, DynamicObjectReader<T> childLoader, Predicate<T> include)
        {
            // The non-generic collection is narrowed to its T elements before the checks in the
            // overload it calls. A null collection therefore throws ArgumentNullException from
            // OfType and not from that overload's own check.
            AddDynamicCollectionNodes(originalObject.OfType<T>(), parent, list, nameProvider, excludedTypeNames, childLoader, include);
        }

        /// <summary>
        /// Adds dynamic collection nodes to the object graph.
        /// </summary>
        /// <remarks>
        /// This method is used to add child nodes for each member found in the collection.
        /// </remarks>
        /// <typeparam name="T">The member type. This method will only look for collection members that are of a certain type.</typeparam>
        /// <param name="originalObject">The collection to be read.</param>
        /// <param name="parent">The parent node.</param>
        /// <param name="list">The output children list.</param>
        /// <param name="nameProvider">A delegate used to extract the name of the nested object.</param>
        /// <param name="excludedTypeNames">The set of type names that are excluded from processing (terminal-nodes).</param>
        /// <param name="childLoader">A child loader.</param>
        protected static void AddDynamicCollectionNodes<T>(IEnumerable<T> originalObject, DynamicCarbonObjectNode parent, IList<DynamicCarbonObjectNode> list, Func<T, string> nameProvider, ISet<string> excludedTypeNames, DynamicObjectReader<T> childLoader)
        {
            AddDynamicCollectionNodes(originalObject, parent, list, nameProvider, excludedTypeNames, childLoader, c => true);
        }

        /// <summary>
        /// Adds dynamic collection nodes to the object graph.
        /// </summary>
        /// <remarks>
        /// This method is used to add child nodes for each member found in the collection. Use the <c>include</c>
        /// predicate to determine if the member is added to the graph.
        /// </remarks>
        /// <typeparam name="T">The member type. This method will only look for collection members that are of a certain type.</typeparam>
        /// <param name="originalObject">The collection to be read.</param>
        /// <param name="parent">The parent node.</param>
        /// <param name="list">The output children list.</param>
        /// <param name="nameProvider">A delegate used to extract the name of the nested object.</param>
        /// <param name="excludedTypeNames">The set of type names that are excluded from processing (terminal-nodes).</param>
        /// <param name="childLoader">A child loader.</param>
        /// <param name="include">The include predicate.</param>
        protected static void AddDynamicCollectionNodes<T>(IEnumerable<T> originalObject, DynamicCarbonObjectNode parent, IList<DynamicCarbonObjectNode> list, Func<T, string> nameProvider, ISet<string> excludedTypeNames, DynamicObjectReader<T> childLoader, Predicate<T> include)
        {
            if (originalObject == null)
            {
                // The guards run before Attempt, so argument errors reach the caller and are not
                // logged and swallowed.
                throw new ArgumentNullException("originalObject");
            }

            if (parent == null)
            {
                throw new ArgumentNullException("parent");
            }

            if (list == null)
            {
                throw new ArgumentNullException("list");
            }

            if (nameProvider == null)
            {
                throw new ArgumentNullException("nameProvider");
            }

            if (excludedTypeNames == null)
            {
                throw new ArgumentNullException("excludedTypeNames");
            }

            if (childLoader == null)
            {
                throw new ArgumentNullException("childLoader");
            }

            if (include == null)
            {
                throw new ArgumentNullException("include");
            }

            // The outer Attempt covers enumerating the source and running the include predicate.
            // If either throws, the error is logged and the remaining items are skipped. The inner
            // Attempt isolates each item, so one failing node does not stop its siblings.
            Attempt<T>(() =>
                {
                    foreach (var item in originalObject.Where(item => include(item)))
                    {
                        Attempt<T>(() => AddDynamicNode(parent, list, nameProvider(item), () => item, excludedTypeNames, childLoader), parent);
                    }
                }, parent);
        }

        /// <summary>
        /// Adds dynamic node.
        /// </summary>
        /// <remarks>
        /// A dynamic object is one which the <c>ICarbonObject</c> product has to be read, or loaded, at runtime. 
        /// </remarks>
        /// <typeparam name="T">The child type.</typeparam>
        /// <param name="parent">The parent node.</param>
        /// <param name="list">The output list.</param>
        /// <param name="objectName">The name of the node.</param>
        /// <param name="sourceObject">The source object.</param>
        /// <param name="excludedTypeNames">The set of type names that are excluded from processing (terminal-nodes).</param>
        /// <param name="childLoader">The child loader.</param>
        protected static void AddDynamicNode<T>(DynamicCarbonObjectNode parent, IList<DynamicCarbonObjectNode> list, string objectName, Func<T> sourceObject, ISet<string> excludedTypeNames, DynamicObjectReader<T> childLoader)
        {
            if (parent == null)
            {
                throw new ArgumentNullException("parent");
            }

            if (list == null)
            {
                throw new ArgumentNullException("list");
            }

            // A null or empty name is rejected, and both cases throw ArgumentNullException.
            if (string.IsNullOrEmpty(objectName))
            {
                throw new ArgumentNullException("objectName");
            }

            if (sourceObject == null)
            {
                throw new ArgumentNullException("sourceObject");
            }

            if (excludedTypeNames == null)
            {
                throw new ArgumentNullException("excludedTypeNames");
            }

            if (childLoader == null)
            {
                throw new ArgumentNullException("childLoader");
            }

            // exclude objects that can't be introspected
            if (excludedTypeNames.Contains(typeof(T).FullName))
            {
                return;
            }

            try
            {
                // Reading through ReadProperty turns any getter failure into CrawlerException,
                // which the catch below logs as a warning, so the node is simply left out.
                var @object = ReadProperty(sourceObject);
                // A null source value adds no node and logs nothing.
                if (@object != null)
                {
                    // add node (without adding hard-reference in target)
                    list.Add(new DynamicCarbonObjectNode(objectName, typeof(T), parent, true, (p, ets) => childLoader(@object, p, ets)));
                }
            }
            catch (CrawlerException)
            {
                // A failed read of a lazily loaded child is only a warning, and no node is added
                // for it.
                Logger.Warn(string.Format(CultureInfo.CurrentCulture, StringResources.PropertyErrorMessage, parent.Parent == null ? "root" : parent.Parent.ObjectName, parent.ObjectName));
            }
        }

        /// <summary>
        /// Creates a object collection under a carbon object.
        /// </summary>
        /// <remarks>
        /// 	<para>
        /// This method is used to create a collection object in the target metadata graph.
        /// You will generally call this from within the converter implementation for an object type.
        /// </para>
        /// 	<para>
        /// This method will create a collection in the target with the object name (parentName) and call
        /// the converter implementation to create the actual child nodes.
        /// The converter implementation will then attach nodes by calling the base <c>ProviderExtractBase.CreateCollection</c>, etc.
        /// </para>
        /// 	<para>
        /// If converter implementations wish to introduce nested collections (e.g. trees) they must do it in the converter implementation even in
        /// the case of a <c>ICarbonObject</c> parent (the base implicitly creates the the carbonObject collection).
        /// In such a case you can setup the tree by creating interim collection objects with <c>CarbonObjectAggregate</c> in the converter implementation.
        /// </para>
        /// 	<para>See the SQL provider implementation for examples.</para>
        /// </remarks>
        /// <typeparam name="TItem">The type of the collection item.</typeparam>
        /// <param name="originalObject">The collection object. Only items of this collection that can be cast to the type parameter are introspected.</param>
        /// <param name="parentCarbon">The parent carbon object node.</param>
        /// <param name="converter">The converter that acts on objects created in the children collection.</param>
        /// <param name="nameProvider">The collection of delegates that converts items in the original object to string names for target objects.</param>
        /// <param name="filterProvider"></param>
        /// <param name="reporter">The progress reporter.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        protected static void CreateCollection<TItem, TCollection>(TCollection originalObject, ICarbonObject parentCarbon, CarbonConverter<TItem> converter, Func<TItem, string> nameProvider, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
            where TCollection : IList<TItem>
        {
            // This passes an always-true predicate. The overload it calls also treats a null
            // include as "take everything".
            CreateCollection(originalObject, parentCarbon, converter, nameProvider, filterProvider, reporter, referenceResolver, x => true);
        }

        /// <summary>
        /// Creates a object collection under a carbon object.
        /// </summary>
        /// <remarks>
        /// 	<para>
        /// This method is used to create a collection object in the target metadata graph.
        /// You will generally call this from within the converter implementation for an object type.
        /// </para>
        /// 	<para>
        /// This method will create a collection in the target with the object name (parentName) and call
        /// the converter implementation to create the actual child nodes.
        /// The converter implementation will then attach nodes by calling the base <c>ProviderExtractBase.CreateCollection</c>, etc.
        /// </para>
        /// 	<para>
        /// If converter implementations wish to introduce nested collections (e.g. trees) they must do it in the converter implementation even in
        /// the case of a <c>ICarbonObject</c> parent (the base implicitly creates the the carbonObject collection).
        /// In such a case you can setup the tree by creating interim collection objects with <c>CarbonObjectAggregate</c> in the converter implementation.
        /// </para>
        /// 	<para>See the SQL provider implementation for examples.</para>
        /// </remarks>
        /// <typeparam name="TItem">The type of the collection item.</typeparam>
        /// <param name="originalObject">The collection object. Only items of this collection that can be cast to the type parameter are introspected.</param>
        /// <param name="parentCarbon">The parent carbon object node.</param>
        /// <param name="converter">The converter that acts on objects created in the children collection.</param>
        /// <param name="nameProvider">The collection of delegates that converts items in the original object to string names for target objects.</param>
        /// <param name="filterProvider"></param>
        /// <param name="reporter">The progress reporter.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        /// <param name="include">The include function.</param>
        protected static void CreateCollection<TItem, TCollection>(TCollection originalObject, ICarbonObject parentCarbon, CarbonConverter<TItem> converter, Func<TItem, string> nameProvider, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, Predicate<TItem> include)
            where TCollection : IList<TItem>
        {
            // Argument checks sit outside Attempt so they surface to the caller. The converter,
            // resolver and filter are not checked here, and a null converter fails per item inside
            // LoadObject, where it is logged.
            if (originalObject == null)
            {
                throw new ArgumentNullException("originalObject");
            }

            if (parentCarbon == null)
            {
                throw new ArgumentNullException("parentCarbon");
            }

            if (nameProvider == null)
            {
                throw new ArgumentNullException("nameProvider");
            }

            // The outer Attempt logs and abandons the whole collection if counting, enumerating or
            // the include predicate throws. The inner Attempt confines a failure to the single
            // item.
            Attempt<TItem>(() =>
                {
                    // This is the full count, which is replaced below whenever an include
                    // predicate is given.
                    var count = originalObject.Count;
                    if (include != null)
                    {
                        // The include predicate runs here once per item and again inside the loop,
                        // so it must return the same answer both times. Otherwise itemIndex can
                        // reach or pass count.
                        count = originalObject.Count(x => include(x));
                    }

                    var processed = 0;
                    foreach (var item in originalObject)
                    {
                        if (include == null || include(item))
                        {
                            // Take a per-item copy before the lambda captures it. The counter only
                            // advances for included items, so indexes run 0 to count-1 with no
                            // gaps. For example, 5 items of which 3 pass the filter report 0/3,
                            // 1/3 and 2/3.
                            var processedLocal = processed++;
                            Attempt<TItem>(() => CreateObject(parentCarbon, nameProvider(item), () => item, converter, filterProvider, reporter, referenceResolver, processedLocal, count), parentCarbon);
                        }
                    }
                }, parentCarbon);
        }

        /// <summary>
        /// Creates a object collection under a carbon object.
        /// </summary>
        /// <remarks>
        /// 	<para>
        /// This method is used to create a collection object in the target metadata graph.
        /// You will generally call this from within the converter implementation for an object type.
        /// </para>
        /// 	<para>
        /// This method will create a collection in the target with the object name (parentName) and call
        /// the converter implementation to create the actual child nodes.
        /// The converter implementation will then attach nodes by calling the base <c>ProviderExtractBase.CreateCollection</c>, etc.
        /// </para>
        /// 	<para>
        /// If converter implementations wish to introduce nested collections (e.g. trees) they must do it in the converter implementation even in
        /// the case of a <c>ICarbonObject</c> parent (the base implicitly creates the the carbonObject collection).
        /// In such a case you can setup the tree by creating interim collection objects with <c>CarbonObjectAggregate</c> in the converter implementation.
        /// </para>
        /// 	<para>See the SQL provider implementation for examples.</para>
        /// </remarks>
        /// <typeparam name="T">The type of the collection item.</typeparam>
        /// <param name="originalObject">The collection object. Only items of this collection that can be cast to the type parameter are introspected.</param>
        /// <param name="parentCarbon">The parent carbon object node.</param>
        /// <param name="converter">The converter that acts on objects created in the children collection.</param>
        /// <param name="nameProvider">The collection of delegates that converts items in the original object to string names for target objects.</param>
        /// <param name="filterProvider"></param>
        /// <param name="reporter">The progress reporter.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        protected static void CreateCollection<T>(ICollection originalObject, ICarbonObject parentCarbon, CarbonConverter<T> converter, Func<T, string> nameProvider, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateCollection(originalObject, parentCarbon, converter, nameProvider, filterProvider, reporter, referenceResolver, c => true);
        }

        /// <summary>
        /// Creates a object collection under a carbon object.
        /// </summary>
        /// <remarks>
        /// 	<para>
        /// This method is used to create a collection object in the target metadata graph.
        /// You will generally call this from within the converter implementation for an object type.
        /// </para>
        /// 	<para>
        /// This method will create a collection in the target with the object name (parentName) and call
        /// the converter implementation to create the actual child nodes.
        /// The converter implementation will then attach nodes by calling the base <c>ProviderExtractBase.CreateCollection</c>, etc.
        /// </para>
        /// 	<para>
        /// If converter implementations wish to introduce nested collections (e.g. trees) they must do it in the converter implementation even in
        /// the case of a <c>ICarbonObject</c> parent (the base implicitly creates the the carbonObject collection).
        /// In such a case you can setup the tree by creating interim collection objects with <c>CarbonObjectAggregate</c> in the converter implementation.
        /// </para>
        /// 	<para>See the SQL provider implementation for examples.</para>
        /// </remarks>
        /// <typeparam name="T">The type of the collection item.</typeparam>
        /// <param name="originalObject">The collection object. Only items of this collection that can be cast to the type parameter are introspected.</param>
        /// <param name="parentCarbon">The parent carbon object node.</param>
        /// <param name="converter">The converter that acts on objects created in the children collection.</param>
        /// <param name="nameProvider">The collection of delegates that converts items in the original object to string names for target objects.</param>
        /// <param name="filterProvider"></param>
        /// <param name="reporter">The progress reporter.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        /// <param name="include">The include function.</param>
        protected static void CreateCollection<T>(ICollection originalObject, ICarbonObject parentCarbon, CarbonConverter<T> converter, Func<T, string> nameProvider, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, Predicate<T> include)
        {
            // OfType drops nulls and elements that are not T, so they are neither counted nor
            // converted.
            CreateCollection(originalObject.OfType<T>(), parentCarbon, converter, nameProvider, filterProvider, reporter, referenceResolver, include);
        }

        /// <summary>
        /// Creates a object collection under a carbon object.
        /// </summary>
        /// <remarks>
        /// 	<para>
        /// This method is used to create a collection object in the target metadata graph.
        /// You will generally call this from within the converter implementation for an object type.
        /// </para>
        /// 	<para>
        /// This method will create a collection in the target with the object name (parentName) and call
        /// the converter implementation to create the actual child nodes.
        /// The converter implementation will then attach nodes by calling the base <c>ProviderExtractBase.CreateCollection</c>, etc.
        /// </para>
        /// 	<para>
        /// If converter implementations wish to introduce nested collections (e.g. trees) they must do it in the converter implementation even in
        /// the case of a <c>ICarbonObject</c> parent (the base implicitly creates the the carbonObject collection).
        /// In such a case you can setup the tree by creating interim collection objects with <c>CarbonObjectAggregate</c> in the converter implementation.
        /// </para>
        /// 	<para>See the SQL provider implementation for examples.</para>
        /// </remarks>
        /// <typeparam name="T">The type of the collection item.</typeparam>
        /// <param name="originalObject">The collection object. Only items of this collection that can be cast to the type parameter are introspected.</param>
        /// <param name="parentCarbon">The parent carbon object node.</param>
        /// <param name="converter">The converter that acts on objects created in the children collection.</param>
        /// <param name="nameProvider">The collection of delegates that converts items in the original object to string names for target objects.</param>
        /// <param name="filterProvider"></param>
        /// <param name="reporter">The progress reporter.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        protected static void CreateCollection<T>(IEnumerable<T> originalObject, ICarbonObject parentCarbon, CarbonConverter<T> converter, Func<T, string> nameProvider, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateCollection(originalObject, parentCarbon, converter, nameProvider, filterProvider, reporter, referenceResolver, c => true);
        }

        /// <summary>
        /// Creates a object collection under a carbon object.
        /// </summary>
        /// <remarks>
        /// 	<para>
        /// This method is used to create a collection object in the target metadata graph.
        /// You will generally call this from within the converter implementation for an object type.
        /// </para>
        /// 	<para>
        /// This method will create a collection in the target with the object name (parentName) and call
        /// the converter implementation to create the actual child nodes.
        /// The converter implementation will then attach nodes by calling the base <c>ProviderExtractBase.CreateCollection</c>, etc.
        /// </para>
        /// 	<para>
        /// If converter implementations wish to introduce nested collections (e.g. trees) they must do it in the converter implementation even in
        /// the case of a <c>ICarbonObject</c> parent (the base implicitly creates the the carbonObject collection).
        /// In such a case you can setup the tree by creating interim collection objects with <c>CarbonObjectAggregate</c> in the converter implementation.
        /// </para>
        /// 	<para>See the SQL provider implementation for examples.</para>
        /// </remarks>
        /// <typeparam name="T">The type of the collection item.</typeparam>
        /// <param name="originalObject">The collection object. Only items of this collection that can be cast to the type parameter are introspected.</param>
        /// <param name="parentCarbon">The parent carbon object node.</param>
        /// <param name="converter">The converter that acts on objects created in the children collection.</param>
        /// <param name="nameProvider">The collection of delegates that converts items in the original object to string names for target objects.</param>
        /// <param name="filterProvider"></param>
        /// <param name="reporter">The progress reporter.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        /// <param name="include">The include function.</param>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Exception is logged.")]
        protected static void CreateCollection<T>(IEnumerable<T> originalObject, ICarbonObject parentCarbon, CarbonConverter<T> converter, Func<T, string> nameProvider, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, Predicate<T> include)
        {
            // As in the IList overload, only these three arguments are checked up front.
            if (originalObject == null)
            {
                throw new ArgumentNullException("originalObject");
            }

            if (parentCarbon == null)
            {
                throw new ArgumentNullException("parentCarbon");
            }

            if (nameProvider == null)
            {
                throw new ArgumentNullException("nameProvider");
            }

            Attempt<T>(() =>
                {
                    // Only elements that are non-null instances of T are counted here, while the
                    // loop below visits every element.
                    var count = originalObject.OfType<T>().Count();
                    if (include != null)
                    {
                        // As above, the predicate is evaluated twice per item and must be
                        // repeatable for the index and count to agree.
                        count = originalObject.OfType<T>().Count(x => include(x));
                    }

                    var processed = 0;
                    foreach (var item in originalObject)
                    {
                        if (include == null || include(item))
                        {
                            // The counter is copied per item for the closure, and it only advances
                            // when the include predicate passes, so itemIndex stays below count.
                            var processedLocal = processed++;
                            Attempt<T>(() => CreateObject(parentCarbon, nameProvider(item), () => item, converter, filterProvider, reporter, referenceResolver, processedLocal, count), parentCarbon);
                        }
                    }
                }, parentCarbon);
        }

        /// <summary>
        /// Creates a deferred reference to an object.
        /// </summary>
        /// <remarks>
        /// This method is used to create a reference to an object that was created in a previous extract. The reference
        /// resolver ensures that deferred references are resolved after the extract is complete synchronously. This method will
        /// by default create the reference after the extract finishes regardless of the object nodes add order.
        /// </remarks>
        /// <typeparam name="T">The target object type.</typeparam>
        /// <param name="targetObject">The target object.</param>
        /// <param name="referenceKey">The reference key.</param>
        /// <param name="referenceType">The reference type.</param>
        /// <param name="parentObject">The parent object.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        protected static void CreateDeferredReference<T>(Func<T> targetObject, string referenceKey, string referenceType, ICarbonObject parentObject, IReferenceResolver referenceResolver)
        {
            if (parentObject == null)
            {
                throw new ArgumentNullException("parentObject");
            }

            if (referenceResolver == null)
            {
                throw new ArgumentNullException("referenceResolver");
            }

            try
            {
                // A getter failure becomes CrawlerException and is logged below. A null target
                // adds no deferred reference.
                var referencedObject = ReadProperty(targetObject);
                if (referencedObject != null)
                {
                    // Resolution is left to the resolver, so the target need not exist in the tree
                    // yet.
                    referenceResolver.AddDeferredReference(referencedObject, referenceKey, referenceType, parentObject);
                }
            }
            catch (CrawlerException)
            {
                // This path logs at error level, while the dynamic-node path logs the same message
                // as a warning.
                Logger.Error(string.Format(CultureInfo.CurrentCulture, StringResources.PropertyErrorMessage, parentObject.Parent == null ? "root" : parentObject.Parent.ObjectName, parentObject.ObjectName));
            }
        }

        /// <summary>
        /// Creates a label.
        /// </summary>
        /// <param name="baseLabel">The base label.</param>
        /// <param name="index">Index within the label prefix.</param>
        /// <returns></returns>
        [SuppressMessage("Microsoft.Design", "CA1045:DoNotPassTypesByReference", MessageId = "1#", Justification = "Considered.")]
        protected static string CreateLabel(string baseLabel, ref int index)
        {
            // The index is incremented after it is used, and the caller sees the new value. For
            // example, base "Column" with index 3 yields "Column Value 3" and leaves index at 4.
            // The text is formatted with the current culture.
            return string.Format(CultureInfo.CurrentCulture, "{0} Value {1}", baseLabel, index++);
        }

        /// <summary>
        /// Creates a carbon object.
        /// </summary>
        /// <remarks>
        /// 	<para>
        /// This is the primary workhorse method for the conversion of source graph objects to carbon objects.
        /// Most of the interface processing will involve the use of this method.
        /// </para>
        /// 	<para>
        /// This method will create nodes in the target graph with name <paramref name="objectName"/> and call the
        /// converter implementation to create child properties and objects. The converter implementation will eventually
        /// call the property or object creation methods (<see cref="CreateProperty{T}"/>, etc.)
        /// passing in the node that was created. That provides the association between the nodes in the graphs to allow child
        /// properties and objects to be added to the node of the target.
        /// </para>
        /// 	<para>
        /// See the SQL provider implementation for examples.
        /// </para>
        /// </remarks>
        /// <typeparam name="T">The type of the original object.</typeparam>
        /// <param name="parent">The parent carbon object node (never null).</param>
        /// <param name="objectName">The name of the new node.</param>
        /// <param name="value">The original source object on which to invoke introspection.</param>
        /// <param name="converter">The converter.</param>
        /// <param name="filterProvider"></param>
        /// <param name="reporter">The progress reporter.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        protected static void CreateObject<T>(ICarbonObject parent, string objectName, Func<T> value, CarbonConverter<T> converter, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            // A lone object is reported as item 0 of 1.
            CreateObject(parent, objectName, value, converter, filterProvider, reporter, referenceResolver, 0, 1);
        }

        /// <summary>
        /// Creates a carbon object.
        /// </summary>
        /// <remarks>
        /// 	<para>
        /// This is the primary workhorse method for the conversion of source graph objects to carbon objects.
        /// Most of the interface processing will involve the use of this method.
        /// </para>
        /// 	<para>
        /// This method will create nodes in the target graph with name <paramref name="objectName"/> and call the
        /// converter implementation to create child properties and objects. The converter implementation will eventually
        /// call the property or object creation methods (<see cref="CreateProperty{T}"/>, etc.)
        /// passing in the node that was created. That provides the association between the nodes in the graphs to allow child
        /// properties and objects to be added to the node of the target.
        /// </para>
        /// 	<para>
        /// See the SQL provider implementation for examples.
        /// </para>
        /// </remarks>
        /// <typeparam name="T">The type of the original object.</typeparam>
        /// <param name="parent">The parent carbon object node (never null).</param>
        /// <param name="objectName">The name of the new node.</param>
        /// <param name="sourceObject">The original source object on which to invoke introspection.</param>
        /// <param name="converter">The converter.</param>
        /// <param name="filterProvider"></param>
        /// <param name="reporter">The progress reporter.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        /// <param name="itemIndex">Index of the item.</param>
        /// <param name="itemsCount">The items count.</param>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Exception is logged.")]
        protected static void CreateObject<T>(ICarbonObject parent, string objectName, Func<T> sourceObject, CarbonConverter<T> converter, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            // filterProvider may be null, which includes everything.
            if (parent == null)
            {
                throw new ArgumentNullException("parent");
            }

            // The filter is consulted before the source getter runs, so objects it rejects are
            // never read. The filter sees the static type name, while the node created below
            // records the runtime type.
            if (filterProvider != null && !filterProvider.ShouldIncludeObject(typeof(T).FullName, objectName, parent))
            {
                return;
            }

            try
            {
                // get original poco
                var value = ReadProperty(sourceObject);

                if (value != null)
                {
                    // add object node (don't call node's AddHardReference)
                    var node = new CarbonObject(objectName, value.GetType());
                    // The node is attached to the parent before it is converted. If conversion
                    // fails partway, the partly filled node stays in the tree.
                    parent.Add(node);

                    // convert or read the poco
                    LoadObject(value, node, converter, filterProvider, reporter, referenceResolver, itemIndex, itemsCount);
                }
            }
            catch (CrawlerException)
            {
                // Only CrawlerException, meaning a failed source read, is handled here. The
                // message names the grandparent, or "root" when there is none, and the parent.
                Logger.Error(string.Format(CultureInfo.CurrentCulture, StringResources.PropertyErrorMessage, parent.Parent == null ? "root" : parent.Parent.ObjectName, parent.ObjectName));
            }
        }

        /// <summary>
        /// Creates a carbon property.
        /// </summary>
        /// <remarks>
        /// This method is used to create target properties with the data fetched via the <paramref name="propertyGetter"/> from
        /// the source object. The call <c>ToString()</c> on the result to read the string value.
        /// </remarks>
        /// <typeparam name="T">The origin property type.</typeparam>
        /// <param name="carbonObject">The parent carbon object.</param>
        /// <param name="propertyKey">The carbon property key.</param>
        /// <param name="propertyGetter">The property getter, called to fetch data from source.</param>
        /// <param name="filterProvider"></param>
        protected static void CreateProperty<T>(ICarbonObject carbonObject, string propertyKey, Func<T> propertyGetter, IFilterProvider filterProvider)
        {
            // filterProvider may be null, which includes every property.
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            // A property the filter rejects is never read from the source.
            if (filterProvider != null && !filterProvider.ShouldIncludeProperty(carbonObject, propertyKey))
            {
                return;
            }

            // Property read failures are logged as warnings and skip only this property, leaving
            // the object in place.
            AttemptWarn<T>(() =>
                {
                    // The getter's value is stored as an invariant-culture string, so numbers and
                    // dates compare the same on any machine. A null value becomes an empty string.
                    // Setting the same key again goes through Properties.Set.
                    carbonObject.Properties.Set(new CarbonProperty(propertyKey, typeof(T), Convert.ToString(ReadProperty(propertyGetter), CultureInfo.InvariantCulture)));
                }, carbonObject);
        }

        /// <summary>
        /// Creates a carbon reference.
        /// </summary>
        /// <param name="targetObject">The target object.</param>
        /// <param name="referenceKey">The reference key.</param>
        /// <param name="referenceType">The reference type.</param>
        /// <param name="parentObject">The parent object.</param>
        protected static void CreateReference(ICarbonObject targetObject, string referenceKey, string referenceType, ICarbonObject parentObject)
        {
            if (parentObject == null)
            {
                throw new ArgumentNullException("parentObject");
            }

            // Only the parent is checked for null. The target, key and type go into the reference
            // as given.
            parentObject.AddReference(new CarbonObjectReference(referenceKey, targetObject, referenceType));
        }

        /// <summary>
        /// Reads the property.
        /// </summary>
        /// <remarks>
        /// This method gracefully accesses the source by catching all exceptions.
        /// </remarks>
        /// <typeparam name="T">The type of the input.</typeparam>
        /// <param name="property">The input.</param>
        /// <returns></returns>
        protected static T ReadProperty<T>(Func<T> property)
        {
            if (property == null)
            {
                throw new ArgumentNullException("property");
            }

            try
            {
                return property();
            }
            catch (OutOfMemoryException)
            {
                throw;
            }
            catch (System.Threading.ThreadAbortException)
            {
                throw;
            }
            catch (Exception ex)
            {
                // Any failure in the getter is rewrapped as CrawlerException, so callers can catch
                // just that type to log and skip one read. Out-of-memory and thread-abort are
                // rethrown unchanged above, so they still end the run.
                throw new CrawlerException("Failed to access property.", ex);
            }
        }

        /// <summary>
        /// Attempts the specified action.
        /// </summary>
        /// <remarks>
        /// The point of this method is to catch anything thrown by the action.
        /// </remarks>
        /// <param name="action">The action.</param>
        /// <param name="associatedObject">The associated object.</param>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Point here is to catch all exceptions.")]
        private static void Attempt<T>(Action action, ICarbonObjectNameTree associatedObject)
        {
            try
            {
                // Anything except out-of-memory and thread-abort is logged and swallowed. The
                // caller cannot tell that the action failed.
                action();
            }
            catch (OutOfMemoryException)
            {
                throw;
            }
            catch (System.Threading.ThreadAbortException)
            {
                throw;
            }
            catch (Exception ex)
            {
                // The same resource format is used as at the read-failure sites, but with
                // different arguments: the object name, the item type and the literal "Exception".
                // The exception itself is passed to the logger.
                Logger.Error(string.Format(CultureInfo.CurrentCulture, StringResources.PropertyErrorMessage, associatedObject.ObjectName, typeof(T), "Exception"), ex);
            }
        }

        /// <summary>
        /// Attempts the warn.
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="action">The action.</param>
        /// <param name="associatedObject">The associated object.</param>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Point here is to catch all exceptions.")]
        private static void AttemptWarn<T>(Action action, ICarbonObjectNameTree associatedObject)
        {
            try
            {
                action();
            }
            catch (OutOfMemoryException)
            {
                throw;
            }
            catch (System.Threading.ThreadAbortException)
            {
                throw;
            }
            catch (Exception ex)
            {
                // Same as Attempt, but logged at warning level. It is used for single properties,
                // where a failure loses one value and not a subtree.
                Logger.Warn(string.Format(CultureInfo.CurrentCulture, StringResources.PropertyErrorMessage, associatedObject.ObjectName, typeof(T), "Exception"), ex);
            }
        }
    }
}
