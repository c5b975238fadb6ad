/*
 * Declares a hook that adjusts generated CodeDom: it processes the test class and the test, setup,
 * teardown and data emitter methods, prepares data-driven test methods, and supplies expressions
 * for test outcome and the current test name.
 */
using System.CodeDom;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Contracts.Generation
{
	public interface ITestDecorator
	{
		void ProcessTestType(CodeTypeDeclaration type);
		void ProcessTestMethod(CodeMemberMethod method, string groupName);
		void ProcessGroupSetupMethod(CodeMemberMethod method);
		void ProcessSetupMethod(CodeMemberMethod method);
		void ProcessTeardownMethod(CodeMemberMethod method);
		void ProcessGroupTeardownMethod(CodeMemberMethod method);
		void ProcessDataEmitterMethod(CodeTypeDeclaration type, CodeMemberMethod method, IDataDrivenDataTarget target, IGenerationContext context);
		void PrepareDataDrivenTestMethod(CodeMemberMethod method, IDataDrivenDataTarget target, IGenerationContext context);

		/// <summary>
		/// The four outcome expressions match the four outcome flags of
		/// ITestStateTracker.RegisterTestEnded.
		/// </summary>
		CodeExpression IsTestPassedExpression { get; }
		CodeExpression IsTestFailedExpression { get; }
		CodeExpression IsTestInconclusiveExpression { get; }
		CodeExpression IsTestSkippedExpression { get; }
		CodeExpression CurrentTestNameExpression { get; }
	}
}
