/*
 * An object path and the status recorded for it.
 */
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.TestResults.Models.Helper
{
    public interface ICoverageTargetState
    {
        string Path { get; }
        TestObjectStatus Status { get; }
    }
}
