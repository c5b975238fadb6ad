/*
 * Pairs a set of status counts with the local start time of a run.
 */
using System;
using System.Collections.Generic;
using GarbeNix.LegiTest.TestResults.Models.Interfaces;

namespace GarbeNix.LegiTest.TestResults.Models.Models
{
    public class LatestRunData : ILatestRunData
    {
        public LatestRunData()
        {

        }

        /// <summary>
        /// ToLocalTime depends on the value's Kind: a Local value is returned unchanged, while Utc
        /// and Unspecified values are treated as UTC and shifted.
        /// </summary>
        public LatestRunData(IEnumerable<ITestObjectStatusData> runData, ITestObjectRun latestRunDate)
        {
            Status = runData;
            StartTimeLocal = latestRunDate.StartTime.ToLocalTime();
        }

        public IEnumerable<ITestObjectStatusData> Status { get; set; }

        public DateTime StartTimeLocal { get; set; }
    }
}
