/*
 * Ties a test run id to a context Guid and a path, under its own id.
 */
using System;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITestObjectRunTestableObject
    {
        long Id { get; set; }

        long TestRunId { get; set; }

        Guid ContextId { get; set; }

        string Path { get; set; }
    }
}
