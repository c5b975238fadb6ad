#region using

using GarbeNix.LegiTest.Contracts.Core;
using System;

#endregion using

namespace GarbeNix.LegiTest.Contracts.Generation
{
    /// <summary>
    /// Interface for the top level test suite container
    /// </summary>
    public interface ITestSuiteContainer
    {
        /// <summary>
        /// Test suite being generated
        /// </summary>
        ITestSuite Suite
        { get; }

        /// <summary>
        /// Add an asset that must be registered
        /// </summary>
        /// <param name="asset">asset that was written</param>
        void AddAsset(ITestAsset asset);


        /// <summary>
        /// Retrieve the asset by its unique id.
        /// </summary>
        /// <param name="uniqueId">primary id to locate the associated asset.</param>
        /// <returns>the corresponsiding asset</returns>
        ITestAsset GetAsset(Guid uniqueId);

        /// <summary>
        /// Create a test group container for the give <see cref="ITestGroup"/>
        /// </summary>
        /// <param name="testGroup">test group to create a container for</param>
        ITestGroupContainer CreateTestGroupContainer(ITestGroup testGroup);

        /// <summary>
        /// Generation target we are generating for.
        /// </summary>
        IGenerationTarget GenerationTarget
        { get; }

        /// <summary>
        /// Callback to prepare the object in prep for emit
        /// </summary>
        void PrepareForEmit();

        /// <summary>
        /// Add assembly references for the specified type as necersary based upon the 
        /// implementation for the specified type.
        /// </summary>
        /// <param name="type">type whose implementing assembly for reference counting</param>
        void AddAssemblyReferenceFor(Type type);
    }
}
