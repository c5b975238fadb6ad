/*
 * One run of a test object: ids, start and optional end time, status, number of tests run and
 * covered items. The run time is derived on each read from the two times through CalculateRunTime.
 */
using System;
using System.Collections.Generic;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
    public class TestObjectRun : ITestObjectRun
    {
        /// <summary>
        /// CoveredItems starts as an empty list, so callers can add to it without a null check.
        /// </summary>
        public TestObjectRun()
        {
            CoveredItems = new List<TestObjectCoveredItem>();
        }

        public virtual long Id { get; set; }

        public virtual long? ParentId { get; set; }

        public virtual DateTime StartTime { get; set; }

        public virtual DateTime? EndTime { get; set; }

        public virtual double RunTimeInSeconds
        {
            get
            {
                return CalculateRunTime(StartTime, EndTime);
            }
        }

        public virtual TestObjectStatus TestObjectStatus { get; set; }

        public virtual long TestObjectId { get; set; }

        public virtual IList<TestObjectCoveredItem> CoveredItems { get; set; }

        public long? NumberOfTestsRun { get; set; }

        /// <summary>
        /// Returns 0 when no end time is set; otherwise returns the span in seconds, e.g. a start
        /// at 10:00:00 and an end at 10:01:30 give 90. An end before the start gives a negative
        /// value.
        /// </summary>
        public static double CalculateRunTime(DateTime startTime, DateTime? endTime)
        {
            if (!endTime.HasValue)
            {
                return 0;
            }

            return (endTime.Value - startTime).TotalSeconds;
        }
    }
}
