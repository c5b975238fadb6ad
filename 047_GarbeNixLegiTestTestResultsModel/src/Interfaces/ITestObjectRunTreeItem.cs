/*
 * Describes a node in a tree of runs: run and parent run ids, times, status, the test object's
 * identity and kinds, assert and exception flags, and child nodes.
 */
using System;
using System.Collections.Generic;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITestObjectRunTreeItem
    {
        long RunId { get; set; }

        DateTime StartTime { get; set; }

        TestObjectStatus TestObjectStatus { get; set; }

        long? ParentRunId { get; set; }

        DateTime? EndTime { get; set; }

        long TestObjectId { get; set; }

        /// <summary>
        /// Nullable and separate from RunId, so a node may have no value here.
        /// </summary>
        long? MostRecentRunId { get; set; }

        TestObjectType TestObjectType { get; set; }

        TestStepType TestStepType { get; set; }

        string TestObjectName { get; set; }

        Guid TestObjectUniqueId { get; set; }

        long? ParentTestObjectId { get; set; }

        bool HasAsserts { get; set; }

        bool HasExceptions { get; set; }

        /// <summary>
        /// Children use this same interface, so the tree can nest to any depth.
        /// </summary>
        IEnumerable<ITestObjectRunTreeItem> Children { get; set; }
    }
}
