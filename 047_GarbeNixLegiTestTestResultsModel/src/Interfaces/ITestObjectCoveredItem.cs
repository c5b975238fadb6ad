/*
 * Pairs a context Guid with a path string, both settable.
 */
using System;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITestObjectCoveredItem
    {
        Guid ContextId { get; set; }

        string Path { get; set; }
    }
}
