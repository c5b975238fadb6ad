/*
 * Declares the assert code generator: each method returns CodeDom statements for one kind of
 * check, tagged with the source element's Guid and name and, for most checks, an assert title.
 * Comparison methods take expected and actual values as reference expressions, and each check kind
 * exists in two overloads, one with a literal message string and one whose message is itself a
 * code expression. Throws builds a check from an element's expected-exception configuration, and
 * PushAssertResult emits a record of expected and actual values.
 */
using System;
using System.Collections.Generic;
using System.CodeDom;
using GarbeNix.LegiTest.Contracts.Core;

namespace GarbeNix.LegiTest.Contracts.Generation
{
	public interface IAssertEmitter
	{
		Type FrameworkExceptionType { get; }
		IEnumerable<CodeStatement> Fail(Guid elementId, string sourceElementName, string assertTitle, string message);
		/// <summary>
		/// True and False take the condition to test as well as expected and actual references,
		/// whereas Equal and the comparison methods take only the references.
		/// </summary>
		IEnumerable<CodeStatement> True(Guid elementId, string sourceElementName, string assertTitle, CodeExpression expression, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, string message);
		IEnumerable<CodeStatement> False(Guid elementId, string sourceElementName, string assertTitle, CodeExpression expression, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, string message);
		IEnumerable<CodeStatement> Equal(Guid elementId, string sourceElementName, string assertTitle, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, string message);
		IEnumerable<CodeStatement> NotEqual(Guid elementId, string sourceElementName, string assertTitle, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, string message);
		IEnumerable<CodeStatement> GreaterThan(Guid elementId, string sourceElementName, string assertTitle, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, string message);
		IEnumerable<CodeStatement> LessThan(Guid elementId, string sourceElementName, string assertTitle, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, string message);
		/// <summary>
		/// The expected type is a runtime Type rather than an expression, so it is fixed when the
		/// code is generated.
		/// </summary>
		IEnumerable<CodeStatement> IsOfType(Guid elementId, string sourceElementName, string assertTitle, Type expectedType, CodeReferenceExpression actualExpression, string message);
		/// <summary>
		/// Inconclusive takes no title and no values, only the element identity and a message.
		/// </summary>
		IEnumerable<CodeStatement> Inconclusive(Guid elementId, string sourceElementName, string message);

		//message parameter is an expression rather than literal
		IEnumerable<CodeStatement> Fail(Guid elementId, string sourceElementName, string assertTitle, CodeExpression message);
		/// <summary>
		/// These mirror the literal-message set one for one, so an implementer must supply both
		/// overloads of every check kind.
		/// </summary>
		IEnumerable<CodeStatement> True(Guid elementId, string sourceElementName, string assertTitle, CodeExpression expression, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, CodeExpression message);
		IEnumerable<CodeStatement> False(Guid elementId, string sourceElementName, string assertTitle, CodeExpression expression, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, CodeExpression message);
		IEnumerable<CodeStatement> Equal(Guid elementId, string sourceElementName, string assertTitle, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, CodeExpression message);
		IEnumerable<CodeStatement> NotEqual(Guid elementId, string sourceElementName, string assertTitle, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, CodeExpression message);
		IEnumerable<CodeStatement> GreaterThan(Guid elementId, string sourceElementName, string assertTitle, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, CodeExpression message);
		IEnumerable<CodeStatement> LessThan(Guid elementId, string sourceElementName, string assertTitle, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, CodeExpression message);
		IEnumerable<CodeStatement> IsOfType(Guid elementId, string sourceElementName, string assertTitle, Type expectedType, CodeReferenceExpression actualExpression, CodeExpression message);
		IEnumerable<CodeStatement> Inconclusive(Guid elementId, string sourceElementName, CodeExpression message);

		/// <summary>
		/// Throws takes a method name and the error configuration, which lists the expected
		/// exception types and whether derived types match, instead of value expressions.
		/// </summary>
		IEnumerable<CodeStatement> Throws(Guid elementId, string sourceElementName, string assertTitle, string methodName, ITestElementErrorConfiguration expectedExceptionTypes);

		/// <summary>
		/// Takes no message or condition, only element identity, title and the two references; the
		/// tracker's PushAssertResult also takes a passed flag, which this signature lacks.
		/// </summary>
		IEnumerable<CodeStatement> PushAssertResult(Guid elementId, string sourceElementName, string assertTitle, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression);
	}
}
