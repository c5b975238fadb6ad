using System;
using System.Diagnostics.CodeAnalysis;
using System.Xml.Linq;
using App.Validation;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Assets;

namespace GarbeNix.LegiTest.Core.Composition
{
    /// <summary>
    /// Provides a way to create test constituents based on an XML element that will export.
    /// </summary>
    [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Instantiable", Justification = "Is correct.")]
    public static class InstantiableComponentFactory
    {
        /// <summary>
        /// The unique type identifier string.
        /// </summary>
        internal const string UniqueTypeIdAttributeName = "uniqueTypeId";

        /// <summary>
        /// Creates the instantiable component.
        /// </summary>
        /// <typeparam name="T">The constituent type.</typeparam>
        /// <param name="element">The element.</param>
        /// <param name="createFunction">The create function.</param>
        private static T CreateInstantiableComponent<T>(XElement element, Func<Guid, T> createFunction)
            where T : class
        {
            var uniqueTypeId = Guid.Empty;
            // A missing or unparsable attribute yields null without calling createFunction; the
            // captured id is only used when parsing succeeded.
            return !element.ParseChildAttribute(UniqueTypeIdAttributeName, XAttributeParsers.Guid(id => uniqueTypeId = id))
                ? null
                : createFunction(uniqueTypeId);
        }

        /// <summary>
        /// Creates the test step for.
        /// </summary>
        /// <param name="element">The element.</param>
        public static ITestStepAction CreateTestStepFor(XElement element)
        {
            // An unknown or missing type id still gives a placeholder, so loading a saved test
            // never yields a null step.
            return CreateInstantiableComponent(element, ElementManager.CreateTestStep) ?? new PlaceholderTestStep();
        }

        /// <summary>
        /// Creates the test assertion for.
        /// </summary>
        /// <param name="element">The element.</param>
        public static ITestAssertion CreateTestAssertionFor(XElement element)
        {
            return CreateInstantiableComponent(element, ElementManager.CreateAssertion) ?? new PlaceholderAssertion();
        }

        /// <summary>
        /// Creates the asset for.
        /// </summary>
        /// <param name="element">The element.</param>
        public static ITestAsset CreateAssetFor(XElement element)
        {
            return CreateInstantiableComponent(element, ElementManager.CreateAsset) ?? new PlaceholderAsset();
        }
    }
}
