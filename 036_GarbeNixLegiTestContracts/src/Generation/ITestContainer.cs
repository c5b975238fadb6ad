/*
 * Declares a per-test builder that is given initialization steps, execution tracks, assertions and
 * teardown steps, and is prepared for emit with its suite container, group container and
 * generation context.
 */
using System;
using System.Collections.Generic;
using System.CodeDom;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Contracts.Generation
{
	public interface ITestContainer
	{
		string MethodName { get; }
		Guid UniqueId { get; }
		string Name { get; }

		void AddInitializationActions(IList<ITestStepAction> testInitializationSteps);
		void AddExecutionTracks(IList<ITestExecutionTrack> executionTracks);
		void AddAssertions(IList<ITestAssertion> assertions);
		void AddTeardownActions(IList<ITestStepAction> teardownSteps);
		/// <summary>
		/// Needs the suite and group containers and the context, so it can run only once those
		/// exist.
		/// </summary>
		void PrepareForEmit(ITestSuiteContainer container, ITestGroupContainer group, IGenerationContext context);
	}
}
