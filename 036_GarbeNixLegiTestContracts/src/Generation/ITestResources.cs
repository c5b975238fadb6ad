#region using

using System;
using System.CodeDom;
using GarbeNix.LegiTest.Contracts.Core;

#endregion using

namespace GarbeNix.LegiTest.Contracts.Generation
{
    /// <summary>
    /// Helper to manage the import and export of resources within the legitest resource system
    /// </summary>
    public interface ITestResources
    {
        /// <summary>
        /// Result code to store the resource within the resource dictionary
        /// </summary>
        /// <param name="resourceKey">resource key under which to store the given expression</param>
        /// <param name="sourceExpression">expression to store into the resource dictionary</param>
        /// <returns>result statement</returns>
        CodeStatement Store(string resourceKey, CodeExpression sourceExpression);

        /// <summary>
        /// Indexer used to access the resource within the resource collection
        /// </summary>
        /// <param name="resourceKey">resource key under which to store the given expression</param>
        CodeIndexerExpression Indexer(string resourceKey);

        /// <summary>
        /// Get the resource as the specified <paramref name="type"/> and assign it to the given
        /// <paramref name="variableName"/>
        /// </summary>
        /// <param name="resourceKey">key to use in retrieving the value</param>
        /// <param name="type">type to cast the return value into</param>
        /// <param name="variableName">name of the variable that should be emitted</param>
        /// <returns>variable declaration statement</returns>
        CodeVariableDeclarationStatement GetAsType(string resourceKey, Type type, string variableName);

        /// <summary>
        /// Expression used to create the instance of the resource dictionary
        /// </summary>
        CodeExpression FieldReferenceExpression
        { get; }
    }
}
