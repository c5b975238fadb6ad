/*
 * Describes one run of a test object: its id, optional parent, start and optional end times,
 * status, test object id, covered items and optional count of tests run.
 */
using System;
using System.Collections.Generic;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.TestResults.Models.Models;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITestObjectRun
    {
        long Id { get; set; }

        long? ParentId { get; set; }

        DateTime StartTime { get; set; }

        DateTime? EndTime { get; set; }

        /// <summary>
        /// Getter only, so each implementer computes or stores this value itself.
        /// </summary>
        double RunTimeInSeconds { get; }

        TestObjectStatus TestObjectStatus { get; set; }

        long TestObjectId { get; set; }

        /// <summary>
        /// Getter only, so callers can change the list's contents but cannot replace the list.
        /// </summary>
        IList<TestObjectCoveredItem> CoveredItems { get; }

        long? NumberOfTestsRun { get; set; }
    }
}
