/*
 * Represents one outcome of an editor: either valid, carrying the new value and no error messages,
 * or invalid, carrying default(T) and the error messages. Instances come only from the static
 * factories, and the values are fixed after construction. The CODE_ANALYSIS symbol is defined so
 * that the compiler keeps the SuppressMessage attributes on the factories.
 */
#define CODE_ANALYSIS

#region Using Directives

using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;

#endregion

namespace GarbeNix.Common.Options
{
    /// <summary>
    /// Models the composed result of the editor.
    /// </summary>
    /// <typeparam name="T">The type of value produced by the editor.</typeparam>
    public class ComposedEditorResult<T>
    {
        private bool isValid;
        private T newValue;
        private IEnumerable<string> errorMessages;

        /// <summary>
        /// Private, so Valid and Invalid are the only ways to build a result; the private setters
        /// stop later changes.
        /// </summary>
        private ComposedEditorResult(bool isValid, T newValue, IEnumerable<string> errorMessages)
        {
            NewValue = newValue;
            IsValid = isValid;
            // Null becomes an empty sequence, so ErrorMessages can be enumerated without a null
            // check; Valid passes null and so yields no messages.
            ErrorMessages = errorMessages ?? Enumerable.Empty<string>();
        }

        [SuppressMessage("Microsoft.Design", "CA1000:DoNotDeclareStaticMembersOnGenericTypes", Justification = "Factory method.")]
        public static ComposedEditorResult<T> Valid(T newValue)
        {
            return new ComposedEditorResult<T>(true, newValue, null);
        }

        [SuppressMessage("Microsoft.Design", "CA1000:DoNotDeclareStaticMembersOnGenericTypes", Justification = "Factory method.")]
        public static ComposedEditorResult<T> Invalid(IEnumerable<string> errorMessages)
        {
            // NewValue is default(T) here, for example null for a string or 0 for an int.
            return new ComposedEditorResult<T>(false, default(T), errorMessages);
        }

        [SuppressMessage("Microsoft.Design", "CA1000:DoNotDeclareStaticMembersOnGenericTypes", Justification = "Factory method.")]
        public static ComposedEditorResult<T> Invalid(string errorMessage)
        {
            // Wraps the single message in a one-element array.
            return new ComposedEditorResult<T>(false, default(T), new[] { errorMessage });
        }

        public bool IsValid
        {
            get { return isValid; }
            private set { isValid = value; }
        }

        public T NewValue
        {
            get { return newValue; }
            private set { newValue = value; }
        }

        public IEnumerable<string> ErrorMessages
        {
            get { return errorMessages; }
            private set { errorMessages = value; }
        }
    }
}
