/*
 * Preserves an assertion step as raw XML. FromXElement keeps the element it reads and ToXElement
 * returns that same element, so the step's data is written back unchanged, and FromXElement must
 * run before ToXElement. The step refuses code generation and always reports its parameters as
 * invalid. It reports no dependencies, assets, preceding elements or assert values, and it asks
 * its owning test for available resources only when one is set.
 */
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.Common.Serialization;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.Core.Schema;

namespace App.Validation
{
    internal class PlaceholderAssertion : TestObject, ITestAssertion, IXElementSerializable, IAnnotationTarget
    {
        public PlaceholderAssertion()
        {
            // The option group carries only the message that the step cannot be edited, and
            // CreationParameters returns it as is.
            creationParameters = new OptionGroup("Placeholder", "Placeholder", "This test step cannot be edited.");

            Name = "Placeholder";
            TestCategory = MiscellaneousTestCategory.Instance;
            IconGeometry = "F1M7,7L7,12.75C3.83,12.75,1.25,10.171,1.25,7L7,7 7,1.25C10.171,1.25,12.75,3.83,12.75,7z M7,0C3.134,0 0,3.133 0,7 0,10.865 3.134,14 7,14 10.865,14 14,10.865 14,7 14,3.133 10.865,0 7,0";

            // Creating the list here means Annotations never returns null, even on an instance
            // that was never deserialized.
            annotations = new NotifiableList<IAnnotation>();
        }

        private XElement storedOriginalElement;
        private readonly IOptionGroup creationParameters;
        private ITest owningTest;

        #region Element members

        /// <summary>
        /// This stays Guid.Empty until FromXElement passes a parsed "uniqueTypeId" value to the
        /// setter through its callback.
        /// </summary>
        public Guid UniqueTypeId { get; private set; }

        public string UniqueTypeName { get { return Strings.ElementManager_Not_available; } }

        /// <summary>
        /// There is no editor for this step, so callers receive null rather than a control.
        /// </summary>
        public ElementEditor CreateUserEditorControl() { return null; }

        public IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            // Throwing stops generation outright, because the step holds no logic from which to
            // build statements.
            throw new InvalidOperationException("Cannot emit code for a placeholder test step.");
        }

        public IEnumerable<string> ParameterizablePropertyNames
        {
            get { yield break; }
        }

        #endregion

        #region Implementation of IInstantiableComponent

        /// <summary>
        ///   This is the option collection that need to be filled in from 
        ///   the user in order to create an instance of the screen.
        /// </summary>
        public IOptionGroup CreationParameters
        {
            get { return this.creationParameters; }
        }

        /// <summary>
        ///   This method is responsible to validate all options
        ///   that where entered by the user.
        /// </summary>
        /// <param name="parameterProvider">
        ///   This is another screen component that implements IParameterProvider and that can be used as a source.
        /// </param>
        public IValidationResult ValidateEnteredParameters(IParameterProvider parameterProvider)
        {
            // The result is invalid whatever provider is passed, so validation never accepts this
            // step.
            return ValidationResult.Invalid("Placeholder assertion is not valid for test generation");
        }
        #endregion

        #region Overrides of TestObject

        public sealed override TestObjectType TestObjectType { get { return TestObjectType.Assert; } }

        #endregion

        #region Implementation of IXElementSerializable

        public XElement ToXElement()
        {
            // Without an earlier FromXElement call there is no element to write back, so
            // serializing fails instead of producing empty XML.
            if (storedOriginalElement == null)
            {
                throw new InvalidOperationException("Cannot serialize a placeholder assertion that has not been deserialized.");
            }

            // The stored instance itself is returned, so changes a caller makes to it also change
            // what later calls return.
            return storedOriginalElement;
        }

        public void FromXElement(XElement element)
        {
            // The id is read from the element before the element is stored, and the callback is
            // what sets UniqueTypeId.
            element.ParseChildAttribute("uniqueTypeId", XAttributeParsers.Guid(g => UniqueTypeId = g));
            // The element is kept by reference and becomes the exact output of ToXElement.
            storedOriginalElement = element;
        }

        #endregion

        #region Overrides of TestObject

        public sealed override string ComponentTypeName { get { return "Assertion"; } }

        #endregion

        #region Implementation of ITestElement

        public ITest OwningTest
        {
            get { return this.owningTest; }
            set { this.owningTest = value; }
        }

        public IEnumerable<ITestResource> GetAvailableTestResources()
        {
            // With no owning test the result is an empty sequence rather than null.
            return OwningTest == null
                       ? Enumerable.Empty<ITestResource>()
                       : OwningTest.GetAvailableTestResources(this);
        }

        public IEnumerable<ITestElement> GetPrecedingElements()
        {
            // These empty iterators make the step invisible to dependency, source and asset
            // lookups.
            yield break;
        }

        public IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            yield break;
        }

        public IEnumerable<ITestElement> FindDependentElements()
        {
            yield break;
        }

        public IEnumerable<ITestElement> FindSourceElements()
        {
            yield break;
        }

        public IEnumerable<string> InspectedResourceKeys
        {
            get { yield break; }
        }

        #endregion

        #region Implementation of ITestAssertion

        public IEnumerable<ITestAssertValue> EmittedAssertValues
        {
            get { yield break; }
        }

        public bool IsRethrowDisabled
        {
            // The step never opts out of rethrowing and never claims to throw.
            get { return false; }
        }

        public ITestElementErrorConfiguration ErrorConfiguration
        {
            get 
            {
                // The global qualifier is needed because, inside this class, the bare name
                // ErrorConfiguration refers to this property and not to the type.
                return global::App.Validation.ErrorConfiguration.Default;
            }
        }

        public bool ThrowsException
        {
            get { return false;}
        }

        #endregion

        #region Implementation of IAnnotationTarget

        public INotifiableList<IAnnotation> Annotations
        {
            get
            {
                return annotations;
            }
        }

        private readonly INotifiableList<IAnnotation> annotations;

        #endregion
    }
}
