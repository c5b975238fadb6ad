/*
 * Declares the runtime tracker that records group and test start and end, runs element and assert
 * bodies, collects assert results with expected and actual values, associates method names with
 * test names and ids, and takes a dictionary of context objects.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestStateTracker
	{
		void RegisterGroupStarted();
		void RegisterGroupEnded();

		/// <summary>
		/// Each start and end call comes in a method-name form and a Guid-plus-name form.
		/// </summary>
		void RegisterTestStarted(string methodName);
		void RegisterTestStarted(Guid testId, string testName);

		void RegisterTestEnded(string methodName, bool isPassed, bool isFailed, bool isInconclusive, bool isSkipped);
		void RegisterTestEnded(Guid testId, string testName, bool isPassed, bool isFailed, bool isInconclusive, bool isSkipped);

		/// <summary>
		/// Bodies arrive as Action delegates, so the tracker itself invokes them and can observe
		/// what they throw.
		/// </summary>
		void RunElement(Guid elementId, string elementName, TestStepType stepType, Action action);
		void RunAssert(Guid elementId, string elementName, Action action);

		void PushAssertResult(string sourceElementName, object expected, object actual, bool passed);
		void PushAssertResult(Guid elementId, string sourceElementName, object expected, object actual, bool passed);

		void SetMethodAssociation(string methodName, string testName, Guid uniqueId);

		void RegisterTestContext(IDictionary<string, object> contextObjects);

		string CurrentTestContext { get; }
	}
}
