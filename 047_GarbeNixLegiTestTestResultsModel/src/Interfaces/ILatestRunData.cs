/*
 * Status entries for a run together with its local start time.
 */
using System;
using System.Collections.Generic;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ILatestRunData
    {
        IEnumerable<ITestObjectStatusData> Status { get; set; }
     
        DateTime StartTimeLocal { get; set; }
    }
}
