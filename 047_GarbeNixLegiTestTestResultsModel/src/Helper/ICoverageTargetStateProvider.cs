/*
 * Supplies path statuses for a context; CoverageCalculator turns them into a lookup by path.
 */
using System;
using System.Collections.Generic;

namespace GarbeNix.LegiTest.TestResults.Models.Helper
{
    public interface ICoverageTargetStateProvider
    {
        IEnumerable<ICoverageTargetState> GetCoverageTargetStates(Guid contextId, Boolean includePartial);
    }
}
