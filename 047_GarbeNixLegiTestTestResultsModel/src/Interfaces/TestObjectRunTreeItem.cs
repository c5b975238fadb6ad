/*
 * Mutable property bag for one run of a test object, shaped as a tree node. It carries run and
 * object identity, timing, status and assert or exception flags, and holds its child nodes in
 * Children.
 */
using System;
using System.Collections.Generic;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public class TestObjectRunTreeItem : ITestObjectRunTreeItem
    {
        public long RunId { get; set; }

        public DateTime StartTime { get; set; }

        public TestObjectStatus TestObjectStatus { get; set; }

        public long? ParentRunId { get; set; }

        public long TestObjectId { get; set; }

        public long? MostRecentRunId { get; set; }

        public TestObjectType TestObjectType { get; set; }

        public TestStepType TestStepType { get; set; }

        public string TestObjectName { get; set; }

        public Guid TestObjectUniqueId { get; set; }

        public long? ParentTestObjectId { get; set; }

        /// <summary>
        /// Nullable, so a run with no end time can be represented.
        /// </summary>
        public DateTime? EndTime { get; set; }

        public bool HasAsserts { get; set; }

        public bool HasExceptions { get; set; }

        /// <summary>
        /// Child nodes are typed as the interface, so any implementation can be nested. The list
        /// stays null until assigned.
        /// </summary>
        public IEnumerable<ITestObjectRunTreeItem> Children { get; set; }
    }
}
