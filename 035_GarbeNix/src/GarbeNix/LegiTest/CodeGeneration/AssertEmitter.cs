/*
 * Builds CodeDom statements that call a test framework's static assert methods. A subclass
 * supplies the assert type and the type-check expression, and may rename the methods. Each
 * overload that takes a string message wraps it in a CodePrimitiveExpression and hands it to the
 * matching CodeExpression overload. The comparison asserts go through WrapAssert, which puts the
 * assert call in a try/catch. That try/catch reports a pass or a fail to the tracker field through
 * PushAssertResult, and on failure it rethrows. Throws emits a different sequence: it calls
 * ExceptionHelper.Throws, records the outcome, then throws ExpectedFailureMismatchException when
 * the expected exception did not occur.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.CodeDom;
using App.TestGeneration;
using GarbeNix.LegiTest.Contracts;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core;
using GarbeNix.LegiTest.Runtime.Exceptions;

namespace GarbeNix.LegiTest.CodeGeneration
{
     /// <summary>
     /// Generates Agnostic Code Dom for an Assert
     /// </summary>
     public abstract class AssertEmitter : IAssertEmitter
     {
        /// <summary>
        /// Every emitted assert call targets static methods of this type, referenced through a
        /// CodeTypeReferenceExpression, so it must expose the methods named by the properties
        /// below.
        /// </summary>
        protected abstract Type AssertType { get; }

        public abstract Type FrameworkExceptionType { get; }

        /// <summary>
        /// These names are written into the generated calls as plain strings. A subclass overrides
        /// one when its framework spells the method differently, for example a comparison method
        /// that is not called "Greater".
        /// </summary>
        protected virtual string FailMethodName { get { return "Fail"; } }
        protected virtual string IsTrueMethodName { get { return "IsTrue"; } }
        protected virtual string IsFalseMethodName { get { return "IsFalse"; } }
        protected virtual string AreEqualMethodName { get { return "AreEqual"; } }
        protected virtual string AreNotEqualMethodName { get { return "AreNotEqual"; } }
        protected virtual string GreaterThanMethodName { get { return "Greater"; } }
        protected virtual string LessThanMethodName { get { return "Less"; } }
        protected virtual string InconclusiveMethodName { get { return "Inconclusive"; } }

        /// <summary>
        /// Generates the dom for Fail
        /// </summary>
        public virtual IEnumerable<CodeStatement> Fail(Guid elementId, string sourceElementName, string assertTitle, string message)
        {
            // Like the other string-message overloads below, this only turns the text into a
            // literal expression. A null message becomes a null literal in the generated call.
            return Fail(elementId, sourceElementName, assertTitle, new CodePrimitiveExpression(message));
        }

        /// <summary>
        /// Generates the dom for True
        /// </summary>
        public virtual IEnumerable<CodeStatement> True(Guid elementId, string sourceElementName, string assertTitle, CodeExpression expression, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, string message)
        {
            return True(elementId, sourceElementName, assertTitle, expression, expectedExpression, actualExpression, new CodePrimitiveExpression(message));
        }

        /// <summary>
        /// Generates the dom for False
        /// </summary>
        public virtual IEnumerable<CodeStatement> False(Guid elementId, string sourceElementName, string assertTitle, CodeExpression expression, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, string message)
        {
            return False(elementId, sourceElementName, assertTitle, expression, expectedExpression, actualExpression, new CodePrimitiveExpression(message));
        }

        /// <summary>
        /// Generates the dom for Equal
        /// </summary>
        public virtual IEnumerable<CodeStatement> Equal(Guid elementId, string sourceElementName, string assertTitle, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, string message)
        {
            return Equal(elementId, sourceElementName, assertTitle, expectedExpression, actualExpression, new CodePrimitiveExpression(message));
        }

        /// <summary>
        /// Generates the dom for NotEqual
        /// </summary>
        public virtual IEnumerable<CodeStatement> NotEqual(Guid elementId, string sourceElementName, string assertTitle, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, string message)
        {
            return NotEqual(elementId, sourceElementName, assertTitle, expectedExpression, actualExpression, new CodePrimitiveExpression(message));
        }

        /// <summary>
        /// Generates the dom for GreaterThan
        /// </summary>
        public virtual IEnumerable<CodeStatement> GreaterThan(Guid elementId, string sourceElementName, string assertTitle, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, string message)
        {
            return GreaterThan(elementId, sourceElementName, assertTitle, expectedExpression, actualExpression, new CodePrimitiveExpression(message));
        }

        /// <summary>
        /// Generates the dom for the LessThan
        /// </summary>
        public virtual IEnumerable<CodeStatement> LessThan(Guid elementId, string sourceElementName, string assertTitle, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, string message)
        {
            return LessThan(elementId, sourceElementName, assertTitle, expectedExpression, actualExpression, new CodePrimitiveExpression(message));
        }

        /// <summary>
        /// Generates the dom for IsOftype
        /// </summary>
        public IEnumerable<CodeStatement> IsOfType(Guid elementId, string sourceElementName, string assertTitle, Type expectedType, CodeReferenceExpression actualExpression, string message)
        {
            // Unlike its neighbours this overload is not virtual, so subclasses cannot change how
            // the string message is wrapped for type checks.
            return IsOfType(elementId, sourceElementName, assertTitle, expectedType, actualExpression, new CodePrimitiveExpression(message));
        }

        /// <summary>
        /// Generates the dom for Inconcluive
        /// </summary>
        public virtual IEnumerable<CodeStatement> Inconclusive(Guid elementId, string sourceElementName, string message)
        {
            // Inconclusive takes no assert title or expected and actual values, because the
            // statement it produces records nothing in the tracker.
            return Inconclusive(elementId, sourceElementName, new CodePrimitiveExpression(message));
        }

        /// <summary>
        /// Generates the dom for Fail
        /// </summary>
        public virtual IEnumerable<CodeStatement> Fail(Guid elementId, string sourceElementName, string assertTitle, CodeExpression message)
        {
            // The generated statement is a single call such as Assert.Fail(message). No result is
            // pushed to the tracker and no try/catch is added, so the framework's own exception
            // ends the test.
            yield return new CodeExpressionStatement(new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(AssertType), FailMethodName, message));
        }

        /// <summary>
        /// Generates the dom for Throws
        /// </summary>
        public IEnumerable<CodeStatement> Throws(Guid elementId, string sourceElementName, string assertTitle, string methodName, ITestElementErrorConfiguration expectedExceptionTypes)
        {
            // The checks live here rather than in EmitThrows because EmitThrows is an iterator,
            // and an iterator runs only when enumerated. Keeping them outside makes a bad argument
            // throw as soon as Throws is called. An empty method name is reported as
            // ArgumentNullException as well.
            if (String.IsNullOrEmpty(methodName))
                throw new ArgumentNullException("methodName");

            if (expectedExceptionTypes == null)
                throw new ArgumentNullException("expectedExceptionTypes");

            return EmitThrows(elementId, sourceElementName, assertTitle, methodName, expectedExceptionTypes);
        }

        private static IEnumerable<CodeStatement> EmitThrows(Guid elementId, string sourceElementName, string assertTitle, string methodName, ITestElementErrorConfiguration expectedExceptionTypes)
        {
            // The list is built once so that the array size and the indices used below come from
            // the same snapshot of the sequence.
            var typeList = expectedExceptionTypes.ExpectedExceptionTypes.ToList();
            // Emits a Type[] sized to the list. With two expected types A and B the output is
            // "Type[] expectedTypes = new Type[2];" followed by expectedTypes[0] = typeof(A) and
            // expectedTypes[1] = typeof(B). An empty list gives a zero-length array and no
            // assignments.
            var expectedTypes = new CodeVariableDeclarationStatement(typeof(Type[]), "expectedTypes", new CodeArrayCreateExpression(typeof(Type), typeList.Count));
            yield return expectedTypes;

            for (int x = 0; x < typeList.Count; x++)
            {
                yield return new CodeAssignStatement(new CodeArrayIndexerExpression(new CodeVariableReferenceExpression("expectedTypes"), new CodePrimitiveExpression(x)), new CodeTypeOfExpression(typeList[x]));
            }

            // An empty snippet statement only produces a blank line, which separates the blocks of
            // the generated method.
            yield return new CodeSnippetStatement(String.Empty);
            // The generated code passes the named method as a method reference with no target
            // object, the type array, and the IncludeDerivedTypes flag as a literal to
            // ExceptionHelper.Throws. The returned Tuple<bool, Type> is stored in a local named
            // result.
            var resultDeclaration = new CodeVariableDeclarationStatement(typeof(Tuple<bool, Type>), "result", new CodeMethodInvokeExpression(
                                                                                                                     new CodeTypeReferenceExpression(typeof(ExceptionHelper)),
                                                                                                                     "Throws",
                                                                                                                     new CodeMethodReferenceExpression(null, methodName),
                                                                                                                     new CodeVariableReferenceExpression("expectedTypes"),
                                                                                                                     new CodePrimitiveExpression(expectedExceptionTypes.IncludeDerivedTypes)
                                                                                                                     )
                                                                   );

            yield return resultDeclaration;

            // The tuple is split into locals because the tracker call and the mismatch exception
            // below both refer to succeeded and actualtype by name.
            var succeeded = new CodeVariableDeclarationStatement(typeof(bool), "succeeded", new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("result"), "Item1"));
            var actualtype = new CodeVariableDeclarationStatement(typeof(Type), "actualtype", new CodePropertyReferenceExpression(new CodeVariableReferenceExpression("result"), "Item2"));
            yield return succeeded;
            yield return actualtype;

            yield return new CodeSnippetStatement(String.Empty);

            // The outcome is recorded before the check, so the tracker also receives failed runs
            // before the throw stops the method. The Guid is rebuilt at run time from its "D" text
            // form, the hyphenated 32-digit form. Unlike WrapAssert, the expected value recorded
            // here is the whole expectedTypes array.
            yield return new CodeExpressionStatement(new CodeMethodInvokeExpression(TestStateTracker.FieldReference, "PushAssertResult", new CodeObjectCreateExpression(typeof(Guid), new CodePrimitiveExpression(elementId.ToString("D"))),
                GetAssertName(sourceElementName, assertTitle), new CodeVariableReferenceExpression("expectedTypes"),
                new CodeVariableReferenceExpression("actualtype"), new CodeVariableReferenceExpression("succeeded")));
            yield return new CodeSnippetStatement(String.Empty);

            // The emitted condition is succeeded == false. Only then does it throw
            // ExpectedFailureMismatchException, carrying the expected types and the type actually
            // seen, so a matching exception lets execution continue past this block.
            var check = new CodeConditionStatement(
                                                new CodeBinaryOperatorExpression(
                                                    new CodeVariableReferenceExpression("succeeded"),
                                                 CodeBinaryOperatorType.ValueEquality,
                                                 new CodePrimitiveExpression(false)));
                check.TrueStatements.Add(new CodeThrowExceptionStatement(new CodeObjectCreateExpression(typeof(ExpectedFailureMismatchException), 
                                                                                                        new CodeVariableReferenceExpression("expectedTypes"),
                                                                                                        new CodeVariableReferenceExpression("actualtype"))));

            yield return check;
        }

        /// <summary>
        /// A null, empty or whitespace-only title yields just the element name as a literal.
        /// Otherwise the name and title are combined through a resource format string using the
        /// current culture. The formatting happens at generation time, so the generated code
        /// contains only the finished string.
        /// </summary>
        private static CodeExpression GetAssertName(string sourceElementName, string assertTitle)
        {
            return string.IsNullOrWhiteSpace(assertTitle) ?
                new CodePrimitiveExpression(sourceElementName) :
                new CodePrimitiveExpression(string.Format(CultureInfo.CurrentCulture, GenerationResources.AssertEmitter_GetAssertName__0_____1_, sourceElementName, assertTitle));
        }

        /// <summary>
        /// The boolean expression goes to IsTrue unchanged. The expected and actual references are
        /// used only for the tracker record, yet they are still required, because WrapAssert
        /// dereferences both. True is not itself an iterator, so these null checks run at call
        /// time.
        /// </summary>
        public virtual IEnumerable<CodeStatement> True(Guid elementId, string sourceElementName, string assertTitle, CodeExpression expression, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, CodeExpression message)
        {
            if (expectedExpression == null)
                throw new ArgumentNullException("expectedExpression");

            if (actualExpression == null)
                throw new ArgumentNullException("actualExpression");

            return WrapAssert(elementId, sourceElementName, assertTitle, new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(AssertType), IsTrueMethodName, expression, message), expectedExpression, actualExpression);
        }

        /// <summary>
        /// Mirrors True, but calls IsFalse. The values recorded in the tracker are still the
        /// expected and actual references, not the condition.
        /// </summary>
        public virtual IEnumerable<CodeStatement> False(Guid elementId, string sourceElementName, string assertTitle, CodeExpression expression, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, CodeExpression message)
        {
            if (expectedExpression == null)
                throw new ArgumentNullException("expectedExpression");
            
            if (actualExpression == null)
                throw new ArgumentNullException("actualExpression");

            return WrapAssert(elementId, sourceElementName, assertTitle, new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(AssertType), IsFalseMethodName, expression, message), expectedExpression, actualExpression);
        }

        /// <summary>
        /// The expected value is passed before the actual value in the emitted AreEqual call, and
        /// the underlying .Expression of each reference is what appears in the generated code.
        /// </summary>
        public virtual IEnumerable<CodeStatement> Equal(Guid elementId, string sourceElementName, string assertTitle, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, CodeExpression message)
        {
            if (expectedExpression == null)
                throw new ArgumentNullException("expectedExpression");

            if (actualExpression == null)
                throw new ArgumentNullException("actualExpression");

            return WrapAssert(elementId, sourceElementName, assertTitle, new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(AssertType), AreEqualMethodName,
                                                                                                        expectedExpression.Expression, actualExpression.Expression, message), expectedExpression, actualExpression);
        }

        /// <summary>
        /// Same shape as Equal, except the emitted call uses the not-equal method name, and the
        /// tracker records success only when that call returns without throwing.
        /// </summary>
        public virtual IEnumerable<CodeStatement> NotEqual(Guid elementId, string sourceElementName, string assertTitle, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, CodeExpression message)
        {
            if (expectedExpression == null)
                throw new ArgumentNullException("expectedExpression");

            if (actualExpression == null)
                throw new ArgumentNullException("actualExpression");

            return WrapAssert(elementId, sourceElementName, assertTitle, new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(AssertType), AreNotEqualMethodName, 
                                                                                                        expectedExpression.Expression, actualExpression.Expression, message), expectedExpression, actualExpression);
        }

        /// <summary>
        /// Emits Greater(expected, actual, message) in that argument order. Which side must be
        /// larger is decided by the framework method this name resolves to, not by this class.
        /// </summary>
        public virtual IEnumerable<CodeStatement> GreaterThan(Guid elementId, string sourceElementName, string assertTitle, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, CodeExpression message)
        {
            if (expectedExpression == null)
                throw new ArgumentNullException("expectedExpression");

            if (actualExpression == null)
                throw new ArgumentNullException("actualExpression");

            return WrapAssert(elementId, sourceElementName, assertTitle, new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(AssertType), GreaterThanMethodName,
                                                                                                        expectedExpression.Expression, actualExpression.Expression, message), expectedExpression, actualExpression);
        }

        /// <summary>
        /// Emits Less(expected, actual, message). Like GreaterThan, the meaning of the comparison
        /// follows the framework method's own argument order.
        /// </summary>
        public virtual IEnumerable<CodeStatement> LessThan(Guid elementId, string sourceElementName, string assertTitle, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression, CodeExpression message)
        {
            if (expectedExpression == null)
                throw new ArgumentNullException("expectedExpression");

            if (actualExpression == null)
                throw new ArgumentNullException("actualExpression");

            return WrapAssert(elementId, sourceElementName, assertTitle, new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(AssertType), LessThanMethodName,
                                                                                                        expectedExpression.Expression, actualExpression.Expression, message), expectedExpression, actualExpression);
        }

        /// <summary>
        /// Here expectedType replaces an expected reference, so it is checked instead of
        /// expectedExpression. Both checks run at call time because WrapAssert is only reached
        /// through the return.
        /// </summary>
        public IEnumerable<CodeStatement> IsOfType(Guid elementId, string sourceElementName, string assertTitle, Type expectedType, CodeReferenceExpression actualExpression, CodeExpression message)
        {
            if (expectedType == null)
                throw new ArgumentNullException("expectedType");

            if (actualExpression == null)
                throw new ArgumentNullException("actualExpression");

            // The tracker's expected value becomes the generated expression
            // typeof(expectedType).FullName, so reports show the type name rather than a Type
            // object.
            return WrapAssert(elementId, sourceElementName, assertTitle, IsOfTypeExpression(expectedType, actualExpression, message),
                              (CodeReferenceExpression)new CodePropertyReferenceExpression(new CodeTypeOfExpression(expectedType), "FullName"), actualExpression);
        }

        /// <summary>
        /// Each framework checks types differently, so the subclass builds the whole assert-call
        /// expression. WrapAssert then runs it inside the try block like any other assert.
        /// </summary>
        protected abstract CodeExpression IsOfTypeExpression(Type expectedType, CodeReferenceExpression actualExpression, CodeExpression message);

        /// <summary>
        /// Generates the dom for Inconcluive
        /// </summary>
        public virtual IEnumerable<CodeStatement> Inconclusive(Guid elementId, string sourceElementName, CodeExpression message)
        {
            // Emits a single AssertType.Inconclusive(message) call, with the message passed as a
            // one-element argument array. No tracker result is recorded.
            yield return new CodeExpressionStatement(new CodeMethodInvokeExpression(new CodeTypeReferenceExpression(AssertType), InconclusiveMethodName, new[] { message }));
        }

        /// <summary>
        /// Records a passing result with a hard-coded true and no assert call around it. The
        /// expected and actual references are dereferenced only when the sequence is enumerated.
        /// </summary>
        public virtual IEnumerable<CodeStatement> PushAssertResult(Guid elementId, string sourceElementName, string assertTitle, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression)
        {
            yield return new CodeExpressionStatement(new CodeMethodInvokeExpression(TestStateTracker.FieldReference, "PushAssertResult", new CodeObjectCreateExpression(typeof(Guid), new CodePrimitiveExpression(elementId.ToString("D"))),
                                                                                    GetAssertName(sourceElementName, assertTitle), expectedExpression.Expression, actualExpression.Expression, new CodePrimitiveExpression(true)));
        }

        /// <summary>
        /// The generated shape is: try { Assert.X(...); tracker.PushAssertResult(id, name,
        /// expected, actual, true); } catch { tracker.PushAssertResult(id, name, expected, actual,
        /// false); throw; }. Because the true result comes after the assert call, it is recorded
        /// only if that call returns normally.
        /// </summary>
        private static IEnumerable<CodeStatement> WrapAssert(Guid elementId, string sourceElementName, string assertTitle, CodeExpression assertExpression, CodeReferenceExpression expectedExpression, CodeReferenceExpression actualExpression)
        {
            var trackerException = new CodeTryCatchFinallyStatement();

            trackerException.TryStatements.Add(new CodeExpressionStatement(assertExpression));
            trackerException.TryStatements.Add(new CodeExpressionStatement(new CodeMethodInvokeExpression(TestStateTracker.FieldReference, "PushAssertResult",
                new CodeObjectCreateExpression(typeof(Guid), new CodePrimitiveExpression(elementId.ToString("D"))), GetAssertName(sourceElementName, assertTitle), expectedExpression.Expression, actualExpression.Expression, new CodePrimitiveExpression(true))));

            // A CodeCatchClause built with no exception type catches System.Exception, so any
            // exception from the assert call or from the first tracker call leads to the false
            // record.
            var catchClause = new CodeCatchClause();

            catchClause.Statements.Add(new CodeExpressionStatement(new CodeMethodInvokeExpression(TestStateTracker.FieldReference, "PushAssertResult",
                new CodeObjectCreateExpression(typeof(Guid), new CodePrimitiveExpression(elementId.ToString("D"))), GetAssertName(sourceElementName, assertTitle), expectedExpression.Expression, actualExpression.Expression, new CodePrimitiveExpression(false))));
            // The bare throw rethrows the original exception with its stack trace, so the test
            // framework still sees and reports the failure after it has been recorded.
            catchClause.Statements.Add(new CodeThrowExceptionStatement());

            trackerException.CatchClauses.Add(catchClause);

            // Exactly one statement is produced, the whole try/catch, and callers add it to the
            // method body as it stands.
            yield return trackerException;
        }
    }
}
