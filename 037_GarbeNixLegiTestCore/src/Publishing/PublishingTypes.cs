/*
 * A publish-target contract and the modes for handling result-publishing settings.
 */
using System.Collections.Generic;
using GarbeNix.LegiTest.Core.Helper;

namespace GarbeNix.LegiTest.Core.Publishing
{
    public interface IPublishTarget
    {
        bool IsValid { get; }

        string Name { get; }

        string TargetDescription { get; }

        /// <summary>
        /// Takes the main assembly, its referenced assemblies, the parameter sets and a
        /// run-after-publish flag, and returns a bool outcome.
        /// </summary>
        bool Publish(string mainAssemblyPath, IEnumerable<string> referencedAssemblyPaths, ICollection<PublishableParameterSet> parameterSets, bool runTestsAfterPublish);
    }

    /// <summary>
    /// DoNotChangeSettings keeps existing settings, while RemoveSettings clears them rather than
    /// setting a value.
    /// </summary>
    public enum ResultsPublishingMode
    {
        SetAllToPublish = 0,
        SetAllToNotPublish = 1,
        DoNotChangeSettings = 2,
        RemoveSettings = 3,
    }
}
