/*
 * Node in a tree of test objects, carrying the object, its type, status, asserts and child nodes.
 * CleanTree prunes branches that have no asserts. HasChildren and ContainsAssert are plain
 * settable flags and are not derived from Children, so whatever builds the tree must set them
 * before pruning.
 */
using System.Collections.Generic;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
    public class TestObjectTreeItem : ITestObjectTreeItem
    {
        public TestObjectTreeItem()
        { }

        /// <summary>
        /// Copies the object's type and sets IsAssert when that type is Assert. A null testObject
        /// throws NullReferenceException.
        /// </summary>
        public TestObjectTreeItem(TestObject testObject)
        {
            TestObject = testObject;
            TestObjectType = testObject.TestObjectType;

            if (TestObjectType == TestObjectType.Assert)
            {
                IsAssert = true;
            }
        } 
        /// <summary>
        /// Same as the one-argument constructor, and also sets Status.
        /// </summary>
        public TestObjectTreeItem(TestObject testObject, TestObjectStatus status)
        {
            TestObject = testObject;
            TestObjectType = testObject.TestObjectType;

            if (TestObjectType == TestObjectType.Assert)
            {
                IsAssert = true;
            }

            Status = status;
        }

        public TestObjectStatus Status { get; set; }
        
        public bool HasChildren { get; set; }

        public bool ContainsAssert { get; set; }

        public bool IsAssert { get; set; }

        public List<TestObjectTreeItem> Children { get; set; }

        public TestObjectType TestObjectType { get; set; }

        public TestObject TestObject { get; set; }

        public List<TestAssert> Asserts { get; set; }

        /// <summary>
        /// Keeps only children flagged ContainsAssert or IsAssert, then recurses into kept children
        /// whose HasChildren flag is set. For example, children A (IsAssert), B (neither) and C
        /// (ContainsAssert, HasChildren) leave A and C, and C is cleaned in turn. A null Children
        /// list is left null, and this node's own flags are not updated.
        /// </summary>
        public void CleanTree()
        {
            var alteredChildList = new List<TestObjectTreeItem>();
            if (Children != null)
            {
                Children.Each(x =>
                {
                    if (x.ContainsAssert || x.IsAssert)
                    {
                        alteredChildList.Add(x);
                    }
                });

                Children = alteredChildList;
                foreach (var child in Children)
                {
                    if (child.HasChildren)
                    {
                        child.CleanTree();
                    }
                }
            }
        }
    }
}
