/*
 * Extends ICoverageTargetState with an id, an optional context Guid, a partial flag, a run
 * date-time and a test object id.
 */
using System;
using GarbeNix.LegiTest.TestResults.Models.Helper;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITestableObject : ICoverageTargetState
    {
        long Id { get; set; }

        Guid? ContextId { get; set; }

        bool IsPartial { get; set; }
        
        DateTime RunDateTime { get; set; }

        long TestObjectId { get; set; }
    }
}
