/*
 * Coverage counts for a group of objects and their percentages of ObjectCount; CoverageState and
 * CoverageStateTree both implement it.
 */
using System;

namespace GarbeNix.LegiTest.TestResults.Models.Helper
{
    public interface ICoverageState
    {
        Int32 ObjectCount { get; }
     
        Int32 PassedCount { get; }
     
        Int32 FailedCount { get; }
     
        Int32 InconclusiveCount { get; }

        Int32 NotCoveredCount { get; }
     
        Double PassedPercent { get; }
     
        Double FailedPercent { get; }
     
        Double InconclusivePercent { get; }
     
        Double NotCoveredPercent { get; }
    }
}
