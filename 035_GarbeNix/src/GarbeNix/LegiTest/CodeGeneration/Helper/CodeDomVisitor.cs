using System.CodeDom;
using System.Diagnostics.CodeAnalysis;

namespace GarbeNix.LegiTest.CodeGeneration.Helper
{
[System.CodeDom.Compiler.GeneratedCode("T4", "1")]
[ExcludeFromCodeCoverage]
public class CodeDomVisitor {

	public CodeDomVisitor () { }

	protected virtual void Visit (CodeObject element) {
		if (element == null) { return; }

		if (element is CodeExpression) { Visit ((CodeExpression) element); return; }
		if (element is CodeStatement) { Visit ((CodeStatement) element); return; }
		if (element is CodeDirective) { Visit ((CodeDirective) element); return; }
		if (element is CodeComment) { Visit ((CodeComment) element); return; }
		if (element is CodeCompileUnit) { Visit ((CodeCompileUnit) element); return; }
		if (element is CodeTypeMember) { Visit ((CodeTypeMember) element); return; }
		if (element is CodeNamespace) { Visit ((CodeNamespace) element); return; }
		if (element is CodeNamespaceImport) { Visit ((CodeNamespaceImport) element); return; }
		if (element is CodeTypeParameter) { Visit ((CodeTypeParameter) element); return; }
		if (element is CodeTypeReference) { Visit ((CodeTypeReference) element); return; }
	}

	protected virtual void Visit (CodeExpression element) {
		if (element == null) { return; }

		if (element is CodeArgumentReferenceExpression) { Visit ((CodeArgumentReferenceExpression) element); return; }
		if (element is CodeArrayCreateExpression) { Visit ((CodeArrayCreateExpression) element); return; }
		if (element is CodeArrayIndexerExpression) { Visit ((CodeArrayIndexerExpression) element); return; }
		if (element is CodeBaseReferenceExpression) { Visit ((CodeBaseReferenceExpression) element); return; }
		if (element is CodeBinaryOperatorExpression) { Visit ((CodeBinaryOperatorExpression) element); return; }
		if (element is CodeCastExpression) { Visit ((CodeCastExpression) element); return; }
		if (element is CodeDefaultValueExpression) { Visit ((CodeDefaultValueExpression) element); return; }
		if (element is CodeDelegateCreateExpression) { Visit ((CodeDelegateCreateExpression) element); return; }
		if (element is CodeDelegateInvokeExpression) { Visit ((CodeDelegateInvokeExpression) element); return; }
		if (element is CodeDirectionExpression) { Visit ((CodeDirectionExpression) element); return; }
		if (element is CodeEventReferenceExpression) { Visit ((CodeEventReferenceExpression) element); return; }
		if (element is CodeFieldReferenceExpression) { Visit ((CodeFieldReferenceExpression) element); return; }
		if (element is CodeIndexerExpression) { Visit ((CodeIndexerExpression) element); return; }
		if (element is CodeMethodInvokeExpression) { Visit ((CodeMethodInvokeExpression) element); return; }
		if (element is CodeMethodReferenceExpression) { Visit ((CodeMethodReferenceExpression) element); return; }
		if (element is CodeObjectCreateExpression) { Visit ((CodeObjectCreateExpression) element); return; }
		if (element is CodeParameterDeclarationExpression) { Visit ((CodeParameterDeclarationExpression) element); return; }
		if (element is CodePrimitiveExpression) { Visit ((CodePrimitiveExpression) element); return; }
		if (element is CodePropertyReferenceExpression) { Visit ((CodePropertyReferenceExpression) element); return; }
		if (element is CodePropertySetValueReferenceExpression) { Visit ((CodePropertySetValueReferenceExpression) element); return; }
		if (element is CodeSnippetExpression) { Visit ((CodeSnippetExpression) element); return; }
		if (element is CodeThisReferenceExpression) { Visit ((CodeThisReferenceExpression) element); return; }
		if (element is CodeTypeOfExpression) { Visit ((CodeTypeOfExpression) element); return; }
		if (element is CodeTypeReferenceExpression) { Visit ((CodeTypeReferenceExpression) element); return; }
		if (element is CodeVariableReferenceExpression) { Visit ((CodeVariableReferenceExpression) element); return; }
	}

	protected virtual void Visit (CodeArgumentReferenceExpression element) { }

	protected virtual void Visit (CodeArrayCreateExpression element) {
		if (element == null) { return; }

		Visit (element.CreateType);
		Visit (element.Initializers);
		Visit (element.SizeExpression);
	}

	protected virtual void Visit (CodeArrayIndexerExpression element) {
		if (element == null) { return; }

		Visit (element.TargetObject);
		Visit (element.Indices);
	}

	protected virtual void Visit (CodeStatement element) {
		if (element == null) { return; }

		if (element is CodeAssignStatement) { Visit ((CodeAssignStatement) element); return; }
		if (element is CodeAttachEventStatement) { Visit ((CodeAttachEventStatement) element); return; }
		if (element is CodeCommentStatement) { Visit ((CodeCommentStatement) element); return; }
		if (element is CodeConditionStatement) { Visit ((CodeConditionStatement) element); return; }
		if (element is CodeExpressionStatement) { Visit ((CodeExpressionStatement) element); return; }
		if (element is CodeGotoStatement) { Visit ((CodeGotoStatement) element); return; }
		if (element is CodeIterationStatement) { Visit ((CodeIterationStatement) element); return; }
		if (element is CodeLabeledStatement) { Visit ((CodeLabeledStatement) element); return; }
		if (element is CodeMethodReturnStatement) { Visit ((CodeMethodReturnStatement) element); return; }
		if (element is CodeRemoveEventStatement) { Visit ((CodeRemoveEventStatement) element); return; }
		if (element is CodeSnippetStatement) { Visit ((CodeSnippetStatement) element); return; }
		if (element is CodeThrowExceptionStatement) { Visit ((CodeThrowExceptionStatement) element); return; }
		if (element is CodeTryCatchFinallyStatement) { Visit ((CodeTryCatchFinallyStatement) element); return; }
		if (element is CodeVariableDeclarationStatement) { Visit ((CodeVariableDeclarationStatement) element); return; }

		Visit (element.LinePragma);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeAssignStatement element) {
		if (element == null) { return; }

		Visit (element.Left);
		Visit (element.Right);

		Visit (element.LinePragma);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeAttachEventStatement element) {
		if (element == null) { return; }

		Visit (element.Event);
		Visit (element.Listener);

		Visit (element.LinePragma);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeAttributeArgument element) {
		if (element == null) { return; }

		Visit (element.Value);
	}

	protected virtual void Visit (CodeAttributeArgumentCollection element) {
		if (element == null) { return; }

		for (int i = 0; i < element.Count; i++) { Visit (element [i]); }
	}

	protected virtual void Visit (CodeAttributeDeclaration element) {
		if (element == null) { return; }

		Visit (element.Arguments);
		Visit (element.AttributeType);
	}

	protected virtual void Visit (CodeAttributeDeclarationCollection element) {
		if (element == null) { return; }

		for (int i = 0; i < element.Count; i++) { Visit (element [i]); }
	}

	protected virtual void Visit (CodeBaseReferenceExpression element) { }

	protected virtual void Visit (CodeBinaryOperatorExpression element) {
		if (element == null) { return; }

		Visit (element.Right);
		Visit (element.Left);
	}

	protected virtual void Visit (CodeCastExpression element) {
		if (element == null) { return; }

		Visit (element.TargetType);
		Visit (element.Expression);
	}

	protected virtual void Visit (CodeCatchClause element) {
		if (element == null) { return; }

		Visit (element.CatchExceptionType);
		Visit (element.Statements);
	}

	protected virtual void Visit (CodeCatchClauseCollection element) {
		if (element == null) { return; }

		for (int i = 0; i < element.Count; i++) { Visit (element [i]); }
	}

	protected virtual void Visit (CodeDirective element) {
		if (element == null) { return; }

		if (element is CodeChecksumPragma) { Visit ((CodeChecksumPragma) element); return; }
		if (element is CodeRegionDirective) { Visit ((CodeRegionDirective) element); return; }
	}

	protected virtual void Visit (CodeChecksumPragma element) { }

	protected virtual void Visit (CodeComment element) { }

	protected virtual void Visit (CodeCommentStatement element) {
		if (element == null) { return; }

		Visit (element.Comment);

		Visit (element.LinePragma);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeCommentStatementCollection element) {
		if (element == null) { return; }

		for (int i = 0; i < element.Count; i++) { Visit (element [i]); }
	}

	protected virtual void Visit (CodeCompileUnit element) {
		if (element == null) { return; }

		if (element is CodeSnippetCompileUnit) { Visit ((CodeSnippetCompileUnit) element); return; }

		Visit (element.Namespaces);
		Visit (element.AssemblyCustomAttributes);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeConditionStatement element) {
		if (element == null) { return; }

		Visit (element.Condition);
		Visit (element.TrueStatements);
		Visit (element.FalseStatements);

		Visit (element.LinePragma);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeTypeMember element) {
		if (element == null) { return; }

		if (element is CodeMemberMethod) { Visit ((CodeMemberMethod) element); return; }
		if (element is CodeMemberEvent) { Visit ((CodeMemberEvent) element); return; }
		if (element is CodeMemberField) { Visit ((CodeMemberField) element); return; }
		if (element is CodeMemberProperty) { Visit ((CodeMemberProperty) element); return; }
		if (element is CodeSnippetTypeMember) { Visit ((CodeSnippetTypeMember) element); return; }
		if (element is CodeTypeDeclaration) { Visit ((CodeTypeDeclaration) element); return; }

		Visit (element.CustomAttributes);

		Visit (element.LinePragma);
		Visit (element.Comments);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeMemberMethod element) {
		if (element == null) { return; }

		if (element is CodeConstructor) { Visit ((CodeConstructor) element); return; }
		if (element is CodeEntryPointMethod) { Visit ((CodeEntryPointMethod) element); return; }
		if (element is CodeTypeConstructor) { Visit ((CodeTypeConstructor) element); return; }

		Visit (element.ReturnType);
		Visit (element.Statements);
		Visit (element.Parameters);
		Visit (element.PrivateImplementationType);
		Visit (element.ImplementationTypes);
		Visit (element.ReturnTypeCustomAttributes);
		Visit (element.TypeParameters);
		Visit (element.CustomAttributes);

		Visit (element.LinePragma);
		Visit (element.Comments);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeConstructor element) {
		if (element == null) { return; }

		Visit (element.BaseConstructorArgs);
		Visit (element.ChainedConstructorArgs);
		Visit (element.ReturnType);
		Visit (element.Statements);
		Visit (element.Parameters);
		Visit (element.PrivateImplementationType);
		Visit (element.ImplementationTypes);
		Visit (element.ReturnTypeCustomAttributes);
		Visit (element.TypeParameters);
		Visit (element.CustomAttributes);

		Visit (element.LinePragma);
		Visit (element.Comments);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeDefaultValueExpression element) {
		if (element == null) { return; }

		Visit (element.Type);
	}

	protected virtual void Visit (CodeDelegateCreateExpression element) {
		if (element == null) { return; }

		Visit (element.DelegateType);
		Visit (element.TargetObject);
	}

	protected virtual void Visit (CodeDelegateInvokeExpression element) {
		if (element == null) { return; }

		Visit (element.TargetObject);
		Visit (element.Parameters);
	}

	protected virtual void Visit (CodeDirectionExpression element) {
		if (element == null) { return; }

		Visit (element.Expression);
	}

	protected virtual void Visit (CodeDirectiveCollection element) {
		if (element == null) { return; }

		for (int i = 0; i < element.Count; i++) { Visit (element [i]); }
	}

	protected virtual void Visit (CodeEntryPointMethod element) {
		if (element == null) { return; }

		Visit (element.ReturnType);
		Visit (element.Statements);
		Visit (element.Parameters);
		Visit (element.PrivateImplementationType);
		Visit (element.ImplementationTypes);
		Visit (element.ReturnTypeCustomAttributes);
		Visit (element.TypeParameters);
		Visit (element.CustomAttributes);

		Visit (element.LinePragma);
		Visit (element.Comments);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeEventReferenceExpression element) {
		if (element == null) { return; }

		Visit (element.TargetObject);
	}

	protected virtual void Visit (CodeExpressionCollection element) {
		if (element == null) { return; }

		for (int i = 0; i < element.Count; i++) { Visit (element [i]); }
	}

	protected virtual void Visit (CodeExpressionStatement element) {
		if (element == null) { return; }

		Visit (element.Expression);

		Visit (element.LinePragma);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeFieldReferenceExpression element) {
		if (element == null) { return; }

		Visit (element.TargetObject);
	}

	protected virtual void Visit (CodeGotoStatement element) {
		if (element == null) { return; }

		Visit (element.LinePragma);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeIndexerExpression element) {
		if (element == null) { return; }

		Visit (element.TargetObject);
		Visit (element.Indices);
	}

	protected virtual void Visit (CodeIterationStatement element) {
		if (element == null) { return; }

		Visit (element.InitStatement);
		Visit (element.TestExpression);
		Visit (element.IncrementStatement);
		Visit (element.Statements);

		Visit (element.LinePragma);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeLabeledStatement element) {
		if (element == null) { return; }

		Visit (element.Statement);

		Visit (element.LinePragma);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeLinePragma element) { }

	protected virtual void Visit (CodeMemberEvent element) {
		if (element == null) { return; }

		Visit (element.Type);
		Visit (element.PrivateImplementationType);
		Visit (element.ImplementationTypes);
		Visit (element.CustomAttributes);

		Visit (element.LinePragma);
		Visit (element.Comments);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeMemberField element) {
		if (element == null) { return; }

		Visit (element.Type);
		Visit (element.InitExpression);
		Visit (element.CustomAttributes);

		Visit (element.LinePragma);
		Visit (element.Comments);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeMemberProperty element) {
		if (element == null) { return; }

		Visit (element.PrivateImplementationType);
		Visit (element.ImplementationTypes);
		Visit (element.Type);
		Visit (element.GetStatements);
		Visit (element.SetStatements);
		Visit (element.Parameters);
		Visit (element.CustomAttributes);

		Visit (element.LinePragma);
		Visit (element.Comments);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeMethodInvokeExpression element) {
		if (element == null) { return; }

		Visit (element.Method);
		Visit (element.Parameters);
	}

	protected virtual void Visit (CodeMethodReferenceExpression element) {
		if (element == null) { return; }

		Visit (element.TargetObject);
		Visit (element.TypeArguments);
	}

	protected virtual void Visit (CodeMethodReturnStatement element) {
		if (element == null) { return; }

		Visit (element.Expression);

		Visit (element.LinePragma);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeNamespace element) {
		if (element == null) { return; }

		Visit (element.Types);
		Visit (element.Imports);
		Visit (element.Comments);
	}

	protected virtual void Visit (CodeNamespaceCollection element) {
		if (element == null) { return; }

		for (int i = 0; i < element.Count; i++) { Visit (element [i]); }
	}

	protected virtual void Visit (CodeNamespaceImport element) {
		if (element == null) { return; }

		Visit (element.LinePragma);
	}

	protected virtual void Visit (CodeNamespaceImportCollection element) {
		if (element == null) { return; }

		for (int i = 0; i < element.Count; i++) { Visit (element [i]); }
	}

	protected virtual void Visit (CodeObjectCreateExpression element) {
		if (element == null) { return; }

		Visit (element.CreateType);
		Visit (element.Parameters);
	}

	protected virtual void Visit (CodeParameterDeclarationExpression element) {
		if (element == null) { return; }

		Visit (element.CustomAttributes);
		Visit (element.Type);
	}

	protected virtual void Visit (CodeParameterDeclarationExpressionCollection element) {
		if (element == null) { return; }

		for (int i = 0; i < element.Count; i++) { Visit (element [i]); }
	}

	protected virtual void Visit (CodePrimitiveExpression element) { }

	protected virtual void Visit (CodePropertyReferenceExpression element) {
		if (element == null) { return; }

		Visit (element.TargetObject);
	}

	protected virtual void Visit (CodePropertySetValueReferenceExpression element) { }

	protected virtual void Visit (CodeRegionDirective element) { }

	protected virtual void Visit (CodeRemoveEventStatement element) {
		if (element == null) { return; }

		Visit (element.Event);
		Visit (element.Listener);

		Visit (element.LinePragma);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeSnippetCompileUnit element) {
		if (element == null) { return; }

		Visit (element.LinePragma);
		Visit (element.Namespaces);
		Visit (element.AssemblyCustomAttributes);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeSnippetExpression element) { }

	protected virtual void Visit (CodeSnippetStatement element) {
		if (element == null) { return; }

		Visit (element.LinePragma);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeSnippetTypeMember element) {
		if (element == null) { return; }

		Visit (element.CustomAttributes);

		Visit (element.LinePragma);
		Visit (element.Comments);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeStatementCollection element) {
		if (element == null) { return; }

		for (int i = 0; i < element.Count; i++) { Visit (element [i]); }
	}

	protected virtual void Visit (CodeThisReferenceExpression element) { }

	protected virtual void Visit (CodeThrowExceptionStatement element) {
		if (element == null) { return; }

		Visit (element.ToThrow);

		Visit (element.LinePragma);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeTryCatchFinallyStatement element) {
		if (element == null) { return; }

		Visit (element.TryStatements);
		Visit (element.CatchClauses);
		Visit (element.FinallyStatements);

		Visit (element.LinePragma);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeTypeConstructor element) {
		if (element == null) { return; }

		Visit (element.ReturnType);
		Visit (element.Statements);
		Visit (element.Parameters);
		Visit (element.PrivateImplementationType);
		Visit (element.ImplementationTypes);
		Visit (element.ReturnTypeCustomAttributes);
		Visit (element.TypeParameters);
		Visit (element.CustomAttributes);

		Visit (element.LinePragma);
		Visit (element.Comments);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeTypeDeclaration element) {
		if (element == null) { return; }

		if (element is CodeTypeDelegate) { Visit ((CodeTypeDelegate) element); return; }

		Visit (element.BaseTypes);
		Visit (element.Members);
		Visit (element.TypeParameters);
		Visit (element.CustomAttributes);

		Visit (element.LinePragma);
		Visit (element.Comments);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeTypeDeclarationCollection element) {
		if (element == null) { return; }

		for (int i = 0; i < element.Count; i++) { Visit (element [i]); }
	}

	protected virtual void Visit (CodeTypeDelegate element) {
		if (element == null) { return; }

		Visit (element.ReturnType);
		Visit (element.Parameters);
		Visit (element.BaseTypes);
		Visit (element.Members);
		Visit (element.TypeParameters);
		Visit (element.CustomAttributes);

		Visit (element.LinePragma);
		Visit (element.Comments);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeTypeMemberCollection element) {
		if (element == null) { return; }

		for (int i = 0; i < element.Count; i++) { Visit (element [i]); }
	}

	protected virtual void Visit (CodeTypeOfExpression element) {
		if (element == null) { return; }

		Visit (element.Type);
	}

	protected virtual void Visit (CodeTypeParameter element) {
		if (element == null) { return; }

		Visit (element.Constraints);
		Visit (element.CustomAttributes);
	}

	protected virtual void Visit (CodeTypeParameterCollection element) {
		if (element == null) { return; }

		for (int i = 0; i < element.Count; i++) { Visit (element [i]); }
	}

	protected virtual void Visit (CodeTypeReference element) {
		if (element == null) { return; }

		Visit (element.TypeArguments);
	}

	protected virtual void Visit (CodeTypeReferenceCollection element) {
		if (element == null) { return; }

		for (int i = 0; i < element.Count; i++) { Visit (element [i]); }
	}

	protected virtual void Visit (CodeTypeReferenceExpression element) {
		if (element == null) { return; }

		Visit (element.Type);
	}

	protected virtual void Visit (CodeVariableDeclarationStatement element) {
		if (element == null) { return; }

		Visit (element.InitExpression);
		Visit (element.Type);

		Visit (element.LinePragma);
		Visit (element.StartDirectives);
		Visit (element.EndDirectives);
	}

	protected virtual void Visit (CodeVariableReferenceExpression element) { }
}
}
