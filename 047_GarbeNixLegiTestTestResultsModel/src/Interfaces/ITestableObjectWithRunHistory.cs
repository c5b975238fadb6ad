/*
 * Adds a getter-only list of runs to a testable object.
 */
using System.Collections.Generic;

namespace GarbeNix.LegiTest.TestResults.Models.Interfaces
{
    public interface ITestableObjectWithRunHistory : ITestableObject
    {
        IList<ITestObjectRun> RunHistory { get; }
    }
}
