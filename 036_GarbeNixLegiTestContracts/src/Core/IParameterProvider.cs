using System;
using System.Collections.Generic;
using System.Linq.Expressions;

namespace GarbeNix.LegiTest.Contracts.Core
{
    /// <summary>
    /// Defines functionality for values coming from the parameter repl space.
    /// </summary>
    public interface IParameterProvider
    {
        /// <summary>
        /// Gets the value of the property lambda provided as the typed parameter expected.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures", Justification = "Required for compiler to understand expected expression tree.")]
        T GetTypedParameter<T>(Guid elementUniqueId, Expression<Func<T>> property);

        /// <summary>
        /// Gets a typed parameter by specifying the name of the property. If the expression provided in the convenience version is not available this can be used.
        /// </summary>
        T GetTypedParameter<T>(Guid elementUniqueId, string propertyName, T defaultValue);

        /// <summary>
        /// Gets a typed parameter by referencing the name of the replacement item.
        /// </summary>
        T GetTypedParameter<T>(string parameterName, T defaultValue);

        /// <summary>
        /// Returns whether the element with provided id is parameterized.
        /// </summary>
        bool IsParameterized(Guid elementUniqueId);

        /// <summary>
        /// Returns the value expanded for known replacement parameters.
        /// </summary>
        string ExpandParametersAndEnvironmentVariables(string value);

        /// <summary>
        /// Provides the space that a resource provider can use to get values it needs from.
        /// </summary>
        void SetResourcesSource(IDictionary<string, object> resources);
    }
}
