/*
 * Builds CodeDOM expressions that create the runtime exception for a failed test step, so that
 * generated test code can wrap whatever it caught with the group, test and step names. Each public
 * method checks its inputs and returns a function. The code generator later calls that function
 * with an expression for the caught exception and gets back a constructor call.
 * CreateUserErrorMessageRethrow can wrap any such function in a further exception that carries the
 * text of a user error annotation.
 */
using System;
using System.CodeDom;
using System.Globalization;
using System.Linq;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Runtime.Exceptions;

namespace GarbeNix.LegiTest.CodeGeneration
{
    public static class ErrorFactory
    {
        /// <summary>
        /// Compared for exact equality with each annotation's type name, so any other spelling
        /// means no user message is found.
        /// </summary>
        private const string UserErrorMessageAnnotationType = "GarbeNix.LegiTest.UserErrorMessage";

        /// <summary>
        /// The returned function emits new TestInitializationStepException(group, test, step,
        /// caught), with the three names fixed as string literals.
        /// </summary>
        public static Func<CodeExpression, CodeExpression> ForTestInitialization(string groupName, string testName, string stepName)
        {
            // These checks run when the factory is created, not when its function runs, and an
            // empty string is rejected with ArgumentNullException just like null.
            if (string.IsNullOrEmpty(groupName)) throw new ArgumentNullException(nameof(groupName));
            if (string.IsNullOrEmpty(testName)) throw new ArgumentNullException(nameof(testName));
            if (string.IsNullOrEmpty(stepName)) throw new ArgumentNullException(nameof(stepName));

            return ei => new CodeObjectCreateExpression(
                typeof(TestInitializationStepException),
                new CodePrimitiveExpression(groupName),
                new CodePrimitiveExpression(testName),
                new CodePrimitiveExpression(stepName),
                ei
            );
        }

        /// <summary>
        /// Same shape as ForTestInitialization, but with TestTeardownStepException as the type.
        /// </summary>
        public static Func<CodeExpression, CodeExpression> ForTestTeardown(string groupName, string testName, string stepName)
        {
            if (string.IsNullOrEmpty(groupName)) throw new ArgumentNullException(nameof(groupName));
            if (string.IsNullOrEmpty(testName)) throw new ArgumentNullException(nameof(testName));
            if (string.IsNullOrEmpty(stepName)) throw new ArgumentNullException(nameof(stepName));

            return ei => new CodeObjectCreateExpression(
                typeof(TestTeardownStepException),
                new CodePrimitiveExpression(groupName),
                new CodePrimitiveExpression(testName),
                new CodePrimitiveExpression(stepName),
                ei
            );
        }

        /// <summary>
        /// Group-level variant with no test name, so the generated call passes the group, the step
        /// and the caught exception.
        /// </summary>
        public static Func<CodeExpression, CodeExpression> ForTestGroupInitialization(string groupName, string stepName)
        {
            if (string.IsNullOrEmpty(groupName)) throw new ArgumentNullException(nameof(groupName));
            if (string.IsNullOrEmpty(stepName)) throw new ArgumentNullException(nameof(stepName));

            return ei => new CodeObjectCreateExpression(
                typeof(TestGroupInitializationStepException),
                new CodePrimitiveExpression(groupName),
                new CodePrimitiveExpression(stepName),
                ei
            );
        }

        /// <summary>
        /// Teardown counterpart of ForTestGroupInitialization, emitting
        /// TestGroupTeardownStepException.
        /// </summary>
        public static Func<CodeExpression, CodeExpression> ForTestGroupTeardown(string groupName, string stepName)
        {
            if (string.IsNullOrEmpty(groupName)) throw new ArgumentNullException(nameof(groupName));
            if (string.IsNullOrEmpty(stepName)) throw new ArgumentNullException(nameof(stepName));

            return ei => new CodeObjectCreateExpression(
                typeof(TestGroupTeardownStepException),
                new CodePrimitiveExpression(groupName),
                new CodePrimitiveExpression(stepName),
                ei
            );
        }

        /// <summary>
        /// Emits TestAssertionException(group, test, assertion, caught), while the overload below
        /// builds a formatted message instead.
        /// </summary>
        public static Func<CodeExpression, CodeExpression> ForTestAssertion(string groupName, string testName, string assertionName)
        {
            if (string.IsNullOrEmpty(groupName)) throw new ArgumentNullException(nameof(groupName));
            if (string.IsNullOrEmpty(testName)) throw new ArgumentNullException(nameof(testName));
            if (string.IsNullOrEmpty(assertionName)) throw new ArgumentNullException(nameof(assertionName));

            return ei => new CodeObjectCreateExpression(
                typeof(TestAssertionException),
                new CodePrimitiveExpression(groupName),
                new CodePrimitiveExpression(testName),
                new CodePrimitiveExpression(assertionName),
                ei
            );
        }

        /// <summary>
        /// Here the caller picks the exception type, and the generated call only compiles if that
        /// type has a constructor taking a string and an Exception.
        /// </summary>
        public static Func<CodeExpression, CodeExpression> ForTestAssertion(Type exceptionType, string groupName, string testName, ITestElement assertion)
        {
            if (exceptionType == null) throw new ArgumentNullException(nameof(exceptionType));
            if (assertion == null) throw new ArgumentNullException(nameof(assertion));
            if (string.IsNullOrEmpty(groupName)) throw new ArgumentNullException(nameof(groupName));
            if (string.IsNullOrEmpty(testName)) throw new ArgumentNullException(nameof(testName));
            var groupNameCodePrimitive = new CodePrimitiveExpression(groupName);
            var testNameCodePrimitive = new CodePrimitiveExpression(testName);
            var assertionNameCodePrimitive = new CodePrimitiveExpression(assertion.Name);
            string errorMessage = "\n\nGroup: {0}\nTest: {1}\nAssertion: {2}\n\n{3}";
            // If the assertion is not an IAnnotationTarget, the cast yields null,
            // GetUserErrorMessage returns null, and the plain template is used.
            var message = (assertion as IAnnotationTarget).GetUserErrorMessage();

            // For example, a message 'Need {x}' becomes 'Need {{x}}' in front of the template. The
            // generated format then yields 'Need {x}', blank lines, the Group, Test and Assertion
            // lines, and finally the caught message.
            if (!string.IsNullOrWhiteSpace(message))
            {
                // Braces in a user message are doubled, so the generated string.Format call
                // keeps them as literal text.
                errorMessage = message.Replace("{", "{{").Replace("}", "}}") + errorMessage;    
            }
            
            var errorMessageCodePrimitive = new CodePrimitiveExpression(errorMessage);
            // Formatting uses the current culture of the process that runs the generated test, not
            // that of the generator.
            var getCultureIfoCodeExpression = new CodePropertyReferenceExpression(new CodeTypeReferenceExpression(typeof(CultureInfo)), "CurrentCulture");
            // These read Message and InnerException from the caught exception when the generated
            // code runs. The caught exception itself is not passed on, and its inner exception
            // takes its place.
            Func<CodeExpression, CodeExpression> GetExErrorMessage = exCoe => new CodePropertyReferenceExpression(exCoe, "Message");
            Func<CodeExpression, CodeExpression> GetExInnerException = exCoe => new CodePropertyReferenceExpression(exCoe, "InnerException");

            return ei => new CodeObjectCreateExpression(
                exceptionType,
                new CodeMethodInvokeExpression(
                    new CodeTypeReferenceExpression(typeof(string)), "Format",
                    getCultureIfoCodeExpression,
                    errorMessageCodePrimitive,
                    groupNameCodePrimitive,
                    testNameCodePrimitive,
                    assertionNameCodePrimitive,
                    GetExErrorMessage(ei)),
                GetExInnerException(ei)
            );
        }

        /// <summary>
        /// The addition happens when the function builds the expression, so the generated code
        /// holds a constant: an index of 2 appears as 3.
        /// </summary>
        public static Func<CodeExpression, CodeExpression> ForTestExecutionStep(string groupName, string testName, string stepName, int executionTrackIndex)
        {
            if (string.IsNullOrEmpty(groupName)) throw new ArgumentNullException(nameof(groupName));
            if (string.IsNullOrEmpty(testName)) throw new ArgumentNullException(nameof(testName));
            if (string.IsNullOrEmpty(stepName)) throw new ArgumentNullException(nameof(stepName));

            return ei => new CodeObjectCreateExpression(
                typeof(TestExecutionStepException),
                new CodePrimitiveExpression(groupName),
                new CodePrimitiveExpression(testName),
                new CodePrimitiveExpression(stepName),
                new CodePrimitiveExpression(executionTrackIndex+1), //add 1 because we track it from 0
                ei
            );
        }

        /// <summary>
        /// The annotation is looked up once, here. With no message, or only white space, the given
        /// factory is returned unchanged and no extra exception appears.
        /// </summary>
        public static Func<CodeExpression, CodeExpression> CreateUserErrorMessageRethrow(IAnnotationTarget annotationTarget, Func<CodeExpression, CodeExpression> exceptionFactory)
        {
            if (annotationTarget == null) throw new ArgumentNullException(nameof(annotationTarget));
            if (exceptionFactory == null) throw new ArgumentNullException(nameof(exceptionFactory));

            var userErrorMessage = annotationTarget.GetUserErrorMessage();

            if (string.IsNullOrWhiteSpace(userErrorMessage))
            {
                return exceptionFactory;
            }

            // The inner factory's expression is nested as the second argument, so the generated
            // code builds the step exception first and then wraps it in UserErrorMessageException.
            return ei => new CodeObjectCreateExpression(
                typeof(UserErrorMessageException),
                new CodePrimitiveExpression(userErrorMessage),
                exceptionFactory(ei)
            );
        }

        /// <summary>
        /// Takes the first matching annotation, so any later duplicate is ignored. A null target,
        /// or annotations whose type is null, give no match rather than throwing.
        /// </summary>
        private static string GetUserErrorMessage(this IAnnotationTarget annotationTarget)
        {
            var userMessageAnnotation =
                annotationTarget?.Annotations.FirstOrDefault(x => x.AnnotationType?.AnnotationTypeName == UserErrorMessageAnnotationType);
            if (userMessageAnnotation == null)
            {
                return null;
            }

            return userMessageAnnotation.AnnotationContent;
        }
    }
}
