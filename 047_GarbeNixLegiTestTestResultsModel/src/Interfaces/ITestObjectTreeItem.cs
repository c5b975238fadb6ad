/*
 * Describes a tree node that wraps a TestObject with its status, kind, asserts and children, plus
 * flags for having children and for containing or being an assert.
 */
using System.Collections.Generic;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.TestResults.Models.Models;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITestObjectTreeItem
    {
        TestObjectStatus Status { get; set; }

        bool HasChildren { get; set; }

        bool ContainsAssert { get; set; }

        bool IsAssert { get; set; }

        /// <summary>
        /// Children are typed as the concrete TestObjectTreeItem, not as this interface.
        /// </summary>
        List<TestObjectTreeItem> Children { get; set; }

        TestObjectType TestObjectType { get; set; }

        TestObject TestObject { get; set; }

        List<TestAssert> Asserts { get; set; }

        void CleanTree();
    }
}
