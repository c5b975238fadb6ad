/*
 * Builds CodeDOM statement sequences for the generator to splice into emitted methods: a disposal
 * pattern like a using block, and try/catch wrappers that turn any caught exception into one made
 * by a caller-supplied factory. Every method is an iterator, so its argument checks and the
 * ToArray copy of the inner statements run only when the result is enumerated, not when the method
 * is called.
 */
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Linq;

namespace GarbeNix.LegiTest.Core.Elements
{
    public static class CodeDomHelpers
    {
        public static IEnumerable<CodeStatement> UsingStatement(Type variableType, string variableName, CodeExpression creationExpression, string comment, IEnumerable<CodeStatement> innerStatements)
        {
            if (variableType == null)
                throw new ArgumentNullException("variableType");
            if (creationExpression == null)
                throw new ArgumentNullException("creationExpression");
            if (innerStatements == null)
                throw new ArgumentNullException("innerStatements");

            // The variable is declared before the try and initialised to default, so it is in
            // scope and definitely assigned inside the finally; if the creation expression throws,
            // it still holds default and the Dispose call is skipped.
            CodeDefaultValueExpression defaultValue = new CodeDefaultValueExpression(new CodeTypeReference(variableType));
            yield return new CodeVariableDeclarationStatement(variableType, variableName, defaultValue);

            List<CodeStatement> tryStatements = new List<CodeStatement>();
            List<CodeStatement> finallyStatements = new List<CodeStatement>();
            CodeVariableReferenceExpression variable = new CodeVariableReferenceExpression(variableName);
            // The optional comment is emitted as the first statement inside the try, just above
            // the assignment.
            if (!String.IsNullOrWhiteSpace(comment))
                tryStatements.Add(new CodeCommentStatement(comment));

            tryStatements.Add(new CodeAssignStatement(variable, creationExpression));
            tryStatements.AddRange(innerStatements);
            // IdentityInequality against default(T) emits a reference comparison, so for a
            // reference type the finally reads "if (variable != null) variable.Dispose();".
            finallyStatements.Add(new CodeConditionStatement(new CodeBinaryOperatorExpression(variable, CodeBinaryOperatorType.IdentityInequality, defaultValue),
                                                new CodeExpressionStatement(new CodeMethodInvokeExpression(variable, "Dispose"))));
            yield return new CodeTryCatchFinallyStatement(tryStatements.ToArray(), new CodeCatchClause[0], finallyStatements.ToArray());
        }

        public static IEnumerable<CodeStatement> Rethrow(IEnumerable<CodeStatement> innerStatements, Func<CodeExpression, CodeExpression> exceptionFactory)
        {
            if (innerStatements == null)
                throw new ArgumentNullException("innerStatements");
            if (exceptionFactory == null)
                throw new ArgumentNullException("exceptionFactory");

            // The factory receives a reference to the caught variable named "exception" and
            // returns the expression that is thrown, for example a new exception that takes it as
            // an inner argument.
            CodeCatchClause catchClause = new CodeCatchClause("exception", new CodeTypeReference(typeof(Exception)));
            catchClause.Statements.Add(new CodeThrowExceptionStatement(exceptionFactory(new CodeVariableReferenceExpression("exception"))));
            // No finally statements are added, so the result is a plain try/catch.
            yield return new CodeTryCatchFinallyStatement(innerStatements.ToArray(), new[] { catchClause }, new CodeStatement[0]);
        }

        public static IEnumerable<CodeStatement> Rethrow(IEnumerable<CodeStatement> innerStatements, Type frameworkExceptionType, Func<CodeExpression, CodeExpression> frameworkExceptionFactory, Func<CodeExpression, CodeExpression> genericExceptionFactory)
        {
            if (innerStatements == null)
                throw new ArgumentNullException("innerStatements");
            if (frameworkExceptionType == null)
                throw new ArgumentNullException("frameworkExceptionType");
            if (frameworkExceptionFactory == null)
                throw new ArgumentNullException("frameworkExceptionFactory");
            if (genericExceptionFactory == null)
                throw new ArgumentNullException("genericExceptionFactory");

            // Catch clauses are emitted in array order, so the framework type is tested before the
            // general Exception clause; both clauses can use the name "exception" because each
            // catch has its own scope.
            CodeCatchClause frameworkCatchClause = new CodeCatchClause("exception", new CodeTypeReference(frameworkExceptionType));
            frameworkCatchClause.Statements.Add(new CodeThrowExceptionStatement(frameworkExceptionFactory(new CodeVariableReferenceExpression("exception"))));
            CodeCatchClause generalCatchClause = new CodeCatchClause("exception", new CodeTypeReference(typeof(Exception)));
            generalCatchClause.Statements.Add(new CodeThrowExceptionStatement(genericExceptionFactory(new CodeVariableReferenceExpression("exception"))));
            yield return new CodeTryCatchFinallyStatement(innerStatements.ToArray(), new[] { frameworkCatchClause, generalCatchClause }, new CodeStatement[0]);
        }
    }
}
