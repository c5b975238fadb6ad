using System.Collections.Generic;

namespace GarbeNix.Common.Wrappers
{
    /// <summary>
    /// IsValid would be expected to be false whenever any error messages are present.
    /// </summary>
    public interface IValidationResult
    {
        /// <summary>
        /// Gets a value indicating whether this instance is valid.
        /// </summary>
        bool IsValid { get; }

        /// <summary>
        /// Gets the validation error messages.
        /// </summary>
        IEnumerable<string> ValidationErrorMessages { get; }
    }
}
