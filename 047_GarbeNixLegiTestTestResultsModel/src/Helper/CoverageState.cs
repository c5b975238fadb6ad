/*
 * Holds coverage counts, read-only from outside, plus percentages derived from them; a state is
 * built from totals, from one object's status, or by summing other states in Combine.
 */
using System;
using System.Collections.Generic;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.TestResults.Models.Helper
{
    public class CoverageState : ICoverageState
    {
        /// <summary>
        /// ObjectCount is the sum of the four counts passed in.
        /// </summary>
        public CoverageState(Int32 passedCount, Int32 failedCount, Int32 inconclusiveCount, Int32 notCoveredCount)
        {
            PassedCount = passedCount;
            FailedCount = failedCount;
            InconclusiveCount = inconclusiveCount;
            NotCoveredCount = notCoveredCount;
            ObjectCount = PassedCount + FailedCount + InconclusiveCount + NotCoveredCount;
        }
     
        /// <summary>
        /// Describes exactly one object, so exactly one of the four counts is 1; any status other
        /// than Passed, Failed or Inconclusive becomes not covered.
        /// </summary>
        public CoverageState(TestObjectStatus status)
        {
            PassedCount = status == TestObjectStatus.Passed ? 1 : 0;
            FailedCount = status == TestObjectStatus.Failed ? 1 : 0;
            InconclusiveCount = status == TestObjectStatus.Inconclusive ? 1 : 0;
            NotCoveredCount = 1 - (PassedCount + FailedCount + InconclusiveCount);
            ObjectCount = 1;
        }
     
        public Int32 PassedCount { get; private set; }
     
        public Int32 FailedCount { get; private set; }
     
        public Int32 InconclusiveCount { get; private set; }
     
        public Int32 NotCoveredCount { get; private set; }
     
        public Int32 ObjectCount { get; private set; }
     
        public Double PassedPercent
        {
            get { return ToPercent(PassedCount); }
        }
     
        public Double FailedPercent
        {
            get { return ToPercent(FailedCount); }
        }
     
        public Double InconclusivePercent
        {
            get { return ToPercent(InconclusiveCount); }
        }
     
        public Double NotCoveredPercent
        {
            get { return ToPercent(NotCoveredCount); }
        }

        /// <summary>
        /// Percent of ObjectCount, or 0.0 when there are no objects; for example, 3 of 4 gives
        /// 75.0.
        /// </summary>
        private Double ToPercent(int count)
        {
            return ObjectCount > 0 ? (count * 100.0) / ObjectCount : 0.0;
        }

        /// <summary>
        /// Sums the four counts and recomputes ObjectCount from the sums; an empty sequence yields
        /// all zeros and every percent 0.0.
        /// </summary>
        public static ICoverageState Combine(IEnumerable<ICoverageState> coverageStates)
        {
            Int32 passedCount = 0;
            Int32 failedCount = 0;
            Int32 inconclusiveCount = 0;
            Int32 notCoveredCount = 0;
     
            foreach (ICoverageState state in coverageStates)
            {
                passedCount += state.PassedCount;
                failedCount += state.FailedCount;
                inconclusiveCount += state.InconclusiveCount;
                notCoveredCount += state.NotCoveredCount;
            }
     
            return new CoverageState(passedCount, failedCount, inconclusiveCount, notCoveredCount);
        }
    }
}
