using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using Garvibex.SchemaEngine.Container;
using Garvibex.SchemaEngine.Interfaces;
using Garvibex.SchemaEngine.SchemaElements;
using Garvibex.SchemaEngine.SchemaElements.Concrete;

namespace GarbeNix.SqlEditor.IntelliPrompt.Completion.ItemProviders
{
    /// <summary>
    /// Supplies database member items to the <see cref="IntelliPromptCompletionAggregator"/>.
    /// </summary>
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling", Justification = "Provides entries from a variety of sources")]
    public static partial class DatabaseMemberListItemProvider
    {
        #region Private Static Methods

        /// <summary>
        /// Gets completion items for the static methods of the classes within the comparable assemblies.
        /// </summary>
        /// <param name="containers">Schema containers to read from; only the first is used.</param>
        /// <param name="options">Code completion options.</param>
        /// <param name="resolver">Used to create fully qualified names.</param>
        /// <param name="forceNonQualified">When true, just returned name of element, no schema.</param>
        /// <returns>List of completion items.</returns>
        private static IEnumerable<ISqlCompletionItem> GetAssemblyClassMethodItems(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            // Both methods are iterators, so this option check and everything below run only when
            // the caller enumerates the result, not when the method is called.
            if (!options.UseClrMemberReflection)
            {
                yield break;
            }

            // Only the first container is read; any further containers are ignored, and an empty
            // sequence yields no items.
            SchemaContainer container = containers.FirstOrDefault();
            if (container == null)
            {
                yield break;
            }

            // Only comparable assemblies contribute. Instance methods are dropped, so only static
            // methods are offered as completion items.
            IEnumerable<SysAssemblyClassMethod> methods = container.Assemblies
                .Where(x => x.IsComparable)
                .SelectMany(a => a.Classes.SelectMany(x => x.Methods).Where(x => x.IsStatic));

            // Items are streamed one at a time from the deferred query, so the assembly, class and
            // method collections are walked again on every enumeration.
            foreach (ISqlCompletionItem item in GetItems(methods, resolver, forceNonQualified))
            {
                yield return item;
            }
        }

        /// <summary>
        /// Gets completion items for the classes within the comparable assemblies.
        /// </summary>
        /// <param name="containers">Schema containers to read from; only the first is used.</param>
        /// <param name="options">Code completion options.</param>
        /// <param name="resolver">Used to create fully qualified names.</param>
        /// <param name="forceNonQualified">When true, just returned name of element, no schema.</param>
        /// <returns>List of completion items.</returns>
        private static IEnumerable<ISqlCompletionItem> GetAssemblyClassItems(IEnumerable<SchemaContainer> containers, CodeCompletionOptions options, IContainerResolver resolver, bool forceNonQualified)
        {
            // The same reflection switch gates classes and methods, so turning it off removes both
            // lists together.
            if (!options.UseClrMemberReflection)
            {
                yield break;
            }

            SchemaContainer container = containers.FirstOrDefault();
            if (container == null)
            {
                yield break;
            }

            // Every class of each comparable assembly is listed, with no filter on the class
            // itself, unlike the static-method filter used for methods.
            IEnumerable<SysAssemblyClass> classes = container.Assemblies
                .Where(x => x.IsComparable)
                .SelectMany(a => a.Classes);

            foreach (ISqlCompletionItem item in GetItems(classes, resolver, forceNonQualified))
            {
                yield return item;
            }
        }

        #endregion
    }
}
