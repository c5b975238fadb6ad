/*
 * Tree node that carries a name and coverage counts copied from a state, with child nodes added
 * through the Tree base; CoverageCalculator.CalculateTree builds these and
 * CoverageStateTreeConverter writes them to JSON.
 */
using System;
using Newtonsoft.Json;
using GarbeNix.Common.Collections.Generic;

namespace GarbeNix.LegiTest.TestResults.Models.Helper
{
    /// <summary>
    /// JSON output goes through CoverageStateTreeConverter, which writes children as a Branches
    /// array.
    /// </summary>
    [JsonConverter(typeof(CoverageStateTreeConverter))]
    public class CoverageStateTree : Tree<ICoverageStateTree>, ICoverageStateTree
    {
        /// <summary>
        /// Copies the counts out of state instead of keeping it; both checks throw
        /// ArgumentNullException, even for a whitespace-only name.
        /// </summary>
        public CoverageStateTree(String name, ICoverageState state)
        {
            if (state == null)
            {
                throw new ArgumentNullException("state");
            }

            if (String.IsNullOrWhiteSpace(name))
            {
                throw new ArgumentNullException("name");
            }

            Name = name;
            PassedCount = state.PassedCount;
            FailedCount = state.FailedCount;
            InconclusiveCount = state.InconclusiveCount;
            NotCoveredCount = state.NotCoveredCount;
            ObjectCount = state.ObjectCount;
        }

        /// <summary>
        /// Parameters come in the order passed, failed, not covered, inconclusive, unlike
        /// CoverageState, so callers must match it; Name stays null here.
        /// </summary>
        public CoverageStateTree(Int32 passedCount, Int32 failedCount, Int32 notCoveredCount, Int32 inconclusiveCount)
        {
            PassedCount = passedCount;
            FailedCount = failedCount;
            InconclusiveCount = inconclusiveCount;
            NotCoveredCount = notCoveredCount;
            ObjectCount = passedCount + failedCount + inconclusiveCount + notCoveredCount;
        }

        public String Name { get; private set; }
     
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
        /// Same rule as CoverageState: 0.0 when ObjectCount is zero.
        /// </summary>
        private Double ToPercent(Int32 count)
        {
            return ObjectCount > 0 ? (count * 100.0) / ObjectCount : 0.0;
        }
    }
}
