namespace GarbeNix.LegiTest.Runtime.Exceptions
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Runtime.Serialization;
    using System.Security.Permissions;
    using System.Text;
    using GarbeNix.LegiTest.Runtime.Properties;

    /// <summary>
    /// Thrown when a different exception type is thrown than what is expected.
    /// </summary>
    [Serializable]
    public class ExpectedFailureMismatchException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the ExpectedFailureMismatchException class.
        /// </summary>
        /// <param name="expectedExceptionTypes">The types of exception that are expected to be thrown.</param>
        /// <param name="actualExceptionType">The actual exception that was thrown.</param>
        public ExpectedFailureMismatchException(IEnumerable<Type> expectedExceptionTypes, Type actualExceptionType)
            : base(BuildMessage(expectedExceptionTypes, actualExceptionType))
        {
        }

        /// <summary>
        /// Initializes a new instance of the ExpectedFailureMismatchException class.
        /// </summary>
        public ExpectedFailureMismatchException()
        {
        }

        /// <summary>
        /// Initializes a new instance of the ExpectedFailureMismatchException class.
        /// </summary>
        /// <param name="message">The message that describes the reason for the exception.</param>
        public ExpectedFailureMismatchException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Initializes a new instance of the ExpectedFailureMismatchException class.
        /// </summary>
        /// <param name="message">The message that describes the reason for the exception.</param>
        /// <param name="innerException">The exception that is the cause of the current exception, or a null reference if no inner exception is specified.</param>
        public ExpectedFailureMismatchException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        /// <summary>
        /// Initializes a new instance of the ExpectedFailureMismatchException class.
        /// </summary>
        /// <param name="info">The SerializationInfo instance reference.</param>
        /// <param name="context">The StreamingContext instance reference.</param>
        protected ExpectedFailureMismatchException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }

        /// <summary>
        /// Build an error message based on the types expeced to be thrown and the type that was actually thrown.
        /// </summary>
        /// <param name="expectedExceptionTypes">The types of exception that are expected to be thrown.</param>
        /// <param name="actualExceptionType">The actual exception that was thrown.</param>
        /// <returns>An error message string.</returns>
        private static string BuildMessage(IEnumerable<Type> expectedExceptionTypes, Type actualExceptionType)
        {
            // Checked here rather than in a constructor body, because the base call runs this
            // method before any constructor body.
            if (expectedExceptionTypes == null)
            {
                throw new ArgumentNullException("expectedExceptionTypes");
            }

            // Each type is formatted through a resource pattern using Name only, so two types with
            // the same short name in different namespaces read the same.
            var exceptionTypesAsStrings =
                expectedExceptionTypes.Select(t => string.Format(CultureInfo.CurrentCulture, Resources.ExpectedFailureMismatchException_BuildMessage___0__, t.Name)).ToList();

            // An empty sequence leaves nothing to list, so it is rejected instead of producing a
            // message with a blank expected part.
            if (!exceptionTypesAsStrings.Any())
            {
                throw new InvalidDataException(Resources.ExpectedFailureMismatchException_BuildMessage_No_expected_types_provided);
            }

            var messageBuilder = new StringBuilder();

            // Example: types A, B and C give "A" and "B" joined by ", ", followed by C formatted
            // through the "or" resource pattern. One type is appended as it is.
            if (exceptionTypesAsStrings.Count() > 1)
            {
                messageBuilder.Append(string.Join(", ", exceptionTypesAsStrings.GetRange(0, exceptionTypesAsStrings.Count() - 1)));
                messageBuilder.AppendFormat(CultureInfo.CurrentCulture, Resources.ExpectedFailureMismatchException_BuildMessage___or__0_, exceptionTypesAsStrings[exceptionTypesAsStrings.Count() - 1]);
            }
            else
            {
                messageBuilder.Append(exceptionTypesAsStrings[0]);
            }

            // The pattern takes the expected list as {0} and the actual type name as {1}.
            string message = Resources.ExpectedFailureMismatchException_BuildMessage_Expected_exception_of_type__0___but_was___1__;

            // A null actual type is reported with the resource's null text instead of throwing.
            return string.Format(
                CultureInfo.CurrentCulture,
                message,
                messageBuilder,
                actualExceptionType == null ? Resources.ExpectedFailureMismatchException_BuildMessage_Null : actualExceptionType.Name);
        }
    }
}
