using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using GarbeNix.Common.Wrappers;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>
    /// Factory to build validation result with minimum effort.
    /// </summary>
    public static class ValidationResultFactory
    {
        /// <summary>
        /// Creates the specified validation result.
        /// </summary>
        /// <param name="errorGatherer">The error gatherer.</param>
        /// <returns>The validation result </returns>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Is valid.")]
        public static IValidationResult Create(Action<List<string>> errorGatherer)
        {
            if (errorGatherer == null)
            {
                throw new ArgumentNullException("errorGatherer");
            }

            var errors = new List<string>();
            // The gatherer fills the list; any entry, even an empty string, makes the result
            // invalid.
            errorGatherer(errors);

            if (errors.Count != 0)
            {
                return ValidationResult.Invalid(errors);
            }

            return ValidationResult.Valid;
        }
    }
}
