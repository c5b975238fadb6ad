/*
 * Declares the output side of code generation: it creates suite containers, test classes and the
 * test, data emitter, ancillary, setup and teardown methods as CodeDom declarations, exposes the
 * assert emitter and test decorator, collects generated items and referenced assemblies, and logs
 * messages with an event.
 */
using System;
using System.Collections.Generic;
using System.CodeDom;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Contracts.Generation
{
	public interface IGenerationTarget
	{
		IList<IGeneratedItem> GeneratedItems { get; }
		IList<IReferencedAssembly> ReferencedAssemblies { get; }

		ITestSuiteContainer CreateTestSuiteContainer(ITestSuite testSuite, string destinationNamespace);

		/// <summary>
		/// Emit takes no arguments, so it acts only on what the target has already collected.
		/// </summary>
		void Emit();

		void LogMessage(GenerationLogMessageLevel level, string message);
		event EventHandler<GenerationLogMessageEventArgs> MessageLogged;

		CodeTypeDeclaration CreateTestClass(string name);
		CodeTypeDeclaration CreateUserTestClass(string name);
		CodeMemberMethod CreateTestMethod(string name, string groupName);
		CodeMemberMethod CreateDataEmitterMethod(string name, Guid testUniqueId);
		CodeMemberMethod CreateAncillaryMethod(string name);
		CodeMemberMethod CreateGroupSetupMethod();
		CodeMemberMethod CreateSetupMethod();
		CodeMemberMethod CreateTeardownMethod();
		CodeMemberMethod CreateGroupTeardownMethod();

		IAssertEmitter AssertEmitter { get; }
		ITestDecorator TestDecorator { get; }
	}
}
