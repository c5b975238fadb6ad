/*
 * Adds imported asset containers as children of a test object: a suite takes the items that are
 * test groups, and a group takes the items that are tests. The constructor casts the object once
 * into container, group and suite views. The properties and AddItems only read those casts.
 */
using System.Linq;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Helper;

namespace App.Validation
{
    internal class TestObjectAdapter
    {
        private readonly ITestAssetContainer _container;
        private readonly ITestGroup _group;
        private readonly ITestSuite _suite;
        public TestObjectAdapter(ITestObject testObject)
        {
            if (testObject == null)
            {
                throw new System.ArgumentNullException("testObject");
            }
            _container = testObject as ITestAssetContainer;
            _group = testObject as ITestGroup;
            _suite = testObject as ITestSuite;
            // A suite gives TestGroup and every other type gives Test, matching the child kind
            // that AddItems puts into a suite or a group.
            ObjectType = testObject.TestObjectType == TestObjectType.TestSuite ? TestObjectType.TestGroup : TestObjectType.Test;
        }
        public ITestAssetContainer Container { get { return _container; } }
        public ITestSuite Suite
        {
            // Null when the object is neither a suite nor a group.
            get { return _suite ?? (_group == null ? null : _group.OwningSuite); }
        }
        public bool IsValid
        {
            get { return Container != null && (_group != null || _suite != null); }
        }
        public TestObjectType ObjectType { get; private set; }
        /// <summary>
        /// An object that is both a suite and a group fills both collections.
        /// </summary>
        public void AddItems(System.Collections.Generic.IList<ITestAssetContainer> importableItems)
        {
            if (_suite != null)
            {
                AddItems(importableItems, _suite.TestGroups);
            }
            if (_group != null)
            {
                AddItems(importableItems, _group.Tests);
            }
        }
        private static void AddItems<T>(System.Collections.Generic.IEnumerable<ITestAssetContainer> importableItems, System.Collections.Generic.ICollection<T> targetCollection)
            where T : INamedComponent
        {
            // Items not of type T are skipped silently.
            foreach (var namedComponent in importableItems.OfType<T>())
            {
                // The name is assigned against the target collection before the item joins it.
                namedComponent.AssignUniqueName(targetCollection);
                targetCollection.Add(namedComponent);
            }
        }
    }
}
