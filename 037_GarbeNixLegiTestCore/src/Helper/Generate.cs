/*
 * Runs a generation step and, if it throws, logs an error to the generation target and then throws
 * a TestGenerationException that wraps the original exception. One overload reads the name and
 * type name from an INamedComponent, and the other takes them as strings. Both check their
 * arguments before running the action, so a null argument throws ArgumentNullException and the
 * action never runs.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Exceptions;
using GarbeNix.LegiTest.Core.Properties;

namespace GarbeNix.LegiTest.Core.Helper
{
    /// <summary>
    /// Generation helper methods
    /// </summary>
    public static class Generate
    {
        /// <summary>
        /// Context wraps and sends context data.
        /// </summary>
        /// <param name="component">The component.</param>
        /// <param name="target">The target.</param>
        /// <param name="action">The action.</param>
        [SuppressMessage("Microsoft.Globalization", "CA1308:NormalizeStringsToUppercase", Justification = "Round-tripping not required")]
        public static void Context(INamedComponent component, IGenerationTarget target, Action action)
        {
            #region Parameter Validation
            if (component == null)
            {
                throw new ArgumentNullException("component");
            }
            if (target == null)
            {
                throw new ArgumentNullException("target");
            }
            if (action == null)
            {
                throw new ArgumentNullException("action");
            }
            #endregion
    
            // Any exception from the action is caught, including a TestGenerationException from a
            // nested Context call, so a nested failure is logged and wrapped again at each level.
            try
            {
                action();
            }
            catch (Exception ex)
            {
                // Logging comes before the throw, so the target records the error even if a caller
                // swallows the exception; the type name is lower-cased with invariant rules, so
                // "Test" becomes "test" in any culture.
                target.LogMessage(GenerationLogMessageLevel.Error, string.Format(CultureInfo.CurrentCulture, Strings.Generate_Error_while_generating__0____1_____2_, component.ComponentTypeName.ToLowerInvariant(), component.Name, ex.GetUnwoundStackTraces()));
                throw new TestGenerationException(component.Name, component.ComponentTypeName.ToLowerInvariant(), ex);
            }
        }

        /// <summary>
        /// Context wraps and sends context data.
        /// </summary>
        /// <param name="name">The name.</param>
        /// <param name="typeName">Name of the type.</param>
        /// <param name="target">The target.</param>
        /// <param name="action">The action.</param>
        [SuppressMessage("Microsoft.Globalization", "CA1308:NormalizeStringsToUppercase", Justification = "Round-tripping not required")]
        public static void Context(string name, string typeName, IGenerationTarget target, Action action)
        {
            #region Parameter Validation
            // Only typeName must be non-null, because ToLowerInvariant is called on it; a null
            // name is passed through to the message and the exception.
            if (typeName == null)
            {
                throw new ArgumentNullException("typeName");
            }
            if (target == null)
            {
                throw new ArgumentNullException("target");
            }
            if (action == null)
            {
                throw new ArgumentNullException("action");
            }
            #endregion
            
            try
            {
                action();
            }
            catch (Exception ex)
            {
                target.LogMessage(GenerationLogMessageLevel.Error, string.Format(CultureInfo.CurrentCulture, Strings.Generate_Error_while_generating__0____1_____2_, typeName.ToLowerInvariant(), name, ex.GetUnwoundStackTraces()));
                throw new TestGenerationException(name, typeName.ToLowerInvariant(), ex);
            }
        }
    }
}
