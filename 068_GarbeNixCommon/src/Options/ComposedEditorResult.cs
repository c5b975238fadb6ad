/*
 * Immutable outcome of a composed-option editor: either valid, carrying the new value, or invalid,
 * carrying error messages with NewValue left at default(T). The constructor is private, so the
 * three static factories are the only way to build one.
 */
using System.Collections.Generic;
using System.Linq;

namespace GarbeNix.Common.Options
{
    public class ComposedEditorResult<T>
    {
        public IEnumerable<string> ErrorMessages { get; private set; }
        public bool IsValid { get; private set; }
        public T NewValue { get; private set; }

        private ComposedEditorResult(bool isValid, T newValue, IEnumerable<string> errorMessages)
        {
            NewValue = newValue;
            IsValid = isValid;
            // A null list becomes an empty sequence, so callers can enumerate ErrorMessages
            // without a null check, including on valid results.
            ErrorMessages = errorMessages ?? Enumerable.Empty<string>();
        }

        public static ComposedEditorResult<T> Invalid(IEnumerable<string> errorMessages)
        {
            return new ComposedEditorResult<T>(false, default(T), errorMessages);
        }

        public static ComposedEditorResult<T> Invalid(string errorMessage)
        {
            return new ComposedEditorResult<T>(false, default(T), new[] { errorMessage });
        }

        public static ComposedEditorResult<T> Valid(T newValue)
        {
            return new ComposedEditorResult<T>(true, newValue, null);
        }
    }
}
