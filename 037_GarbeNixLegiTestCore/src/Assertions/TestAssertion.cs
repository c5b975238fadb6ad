using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using App.Validation;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.Common.Serialization;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Composition;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.Core.Schema;

namespace GarbeNix.LegiTest.Core.Assertions
{
    /// <summary>
    /// A test assertion represents the basic element of a test. This assertion might for example check
    /// that a resource has a certain value after a test action ran. Each basic assertion might have
    /// a list of <see cref="IOption{T}"/> supplied as parameters, as well as options for error configuration.
    /// </summary>
    public abstract class TestAssertion : TestObject, ITestAssertion
    {
        /// <summary>
        /// Represents the name of the TestAssertion XElement.
        /// </summary>
        private const string XmlTagName = "TestAssertion";

        /// <summary>
        /// Represents the name of the Annotations XElement.
        /// </summary>
        internal const string AnnotationsElementName = "Annotations";

        #region Private Members

        /// <summary>
        /// The owning test.
        /// </summary>
        private ITest owningTest;

        /// <summary>
        /// Holds a reference to the error configuration.
        /// </summary>
        private readonly ErrorConfiguration errorConfiguration;

        /// <summary>
        /// Holds a reference to the parameter definition.
        /// </summary>
        private readonly IOptionGroup creationParameters;

        /// <summary>
        /// Holds annotations for this test assertion. 
        /// </summary>
        private readonly INotifiableList<IAnnotation> annotations;
        #endregion

        #region Constructor

        /// <summary>
        /// Creates a basic that for a certain <paramref name="uniqueTypeId"/>.
        /// </summary>
        /// <param name="uniqueTypeId">The unique type ID for an instance of this assertion.</param>
        /// <param name="creationParameters">The parameters used when creating an instance.</param>
        /// <exception cref="ArgumentNullException">
        /// The <paramref name="creationParameters"/> is null.
        /// </exception>
        protected TestAssertion(Guid uniqueTypeId, IOptionGroup creationParameters)
        {
            // The null check comes first because the option group is dereferenced a few lines
            // below when options are bound to this assertion.
            if (creationParameters == null)
                throw new ArgumentNullException("creationParameters");

            this.creationParameters = creationParameters;

            UniqueTypeId = uniqueTypeId;

            // Options that refer to a test element are pointed back at this assertion, so each one
            // can reach its owner. This runs before the error configuration and annotations exist,
            // so an option callback must not read those fields yet.
            CreationParameters.OfType<ITestElementOption>().Each(x => x.SetAssociatedTestElement(this));

            errorConfiguration = new ErrorConfiguration();
            // The list is created empty and lives as long as the assertion; loading fills it in
            // place instead of replacing it, which keeps the change handler attached below valid.
            annotations = new NotifiableList<IAnnotation>();

            // Need as extra event
            Annotations.CollectionChanged += ChildCollectionChangedWithNotification;
        }
        #endregion

        #region ITestAssertion members

        /// <summary>
        /// Gets the unique type ID.
        /// </summary>
        public Guid UniqueTypeId { get; private set; }

        /// <summary>
        /// Returns the unique type name.
        /// </summary>
        /// <value>The name of the type.</value>
        public string UniqueTypeName
        {
            get { return ElementManager.GetElementName(this); }
        }

        /// <summary>
        /// Gets the keys of the resources inspected by this assertion.
        /// </summary>
        public abstract IEnumerable<string> InspectedResourceKeys { get; }

        /// <summary>
        /// Gets the values emitted by this assertion.
        /// </summary>
        public abstract IEnumerable<ITestAssertValue> EmittedAssertValues { get; }
        #endregion

        #region IEditableElement members

        /// <summary>
        /// Create an editor control.
        /// </summary>
        /// <returns>Returns null as default. If no editor should be displayed, the corresponding property must be set.</returns>
        public virtual ElementEditor CreateUserEditorControl()
        {
            return null;
        }

        /// <summary>
        /// Returns the names of all parameterizable properties.
        /// </summary>
        public virtual IEnumerable<string> ParameterizablePropertyNames
        {
            get { return Enumerable.Empty<string>(); }
        }
        #endregion

        #region IParameterizableObject members

        /// <summary>
        /// Gets the <see cref="IOptionGroup"/> containing the creation parameters that may be passed to the
        /// constructor of this component type. 
        /// <remarks>
        /// When an instance is created and initialized via <see cref="ITestObject.InitializeNewObject"/>, the
        /// values entered for the creation parameters must be set as runtime values.
        /// </remarks>
        /// </summary>
        public IOptionGroup CreationParameters
        {
            get { return creationParameters; }
        }

        /// <summary>
        /// A wrapper method around <see cref="ValidateParameters"/> that also sets the results in the UI.
        /// </summary>
        /// <param name="parameterProvider">The parameter provider.</param>
        /// <returns>A validation result.</returns>
        public IValidationResult ValidateEnteredParameters(IParameterProvider parameterProvider)
        {
            var result = ValidateParameters(parameterProvider);
            SetValidationResult(result);
            return result;
        }

        /// <summary>
        /// Validates the assertion parameters.
        /// </summary>
        /// <param name="parameterProvider">The parameter provider.</param>
        /// <returns>A validation result.</returns>
        protected abstract IValidationResult ValidateParameters(IParameterProvider parameterProvider);

        #endregion

        #region ITestElement members

        /// <summary>
        /// Creates statements.
        /// </summary>
        /// <returns>A collection of all statements to create.</returns>
        /// <param name="container">The test generation container containing the element.</param>
        /// <param name="context">The generation context containing general informations about the test generation.</param>
        public abstract IEnumerable<CodeStatement> CreateStatements(
            ITestSuiteContainer container, IGenerationContext context);

        /// <summary>
        /// Gets the owning test.
        /// </summary>
        public ITest OwningTest
        {
            get { return owningTest; }
            set
            {
                // The owning test is also set as the parent, so both always point at the same
                // object. Setting null detaches the assertion from both.
                owningTest = value;

                Parent = value;
            }
        }

        /// <summary>
        /// Probes for the unique IDs of all assets used by this resource.
        /// </summary>
        /// <returns>All unique IDs of all assets used by this resource.</returns>
        public abstract IEnumerable<Guid> GetUsedAssetUniqueIds();

        /// <summary>
        /// Gets the available test resources for this element.
        /// </summary>
        /// <returns>All available resources that can be used (not other conditions),</returns>
        public IEnumerable<ITestResource> GetAvailableTestResources()
        {
            // An assertion not yet placed in a test has no context to search, so it reports
            // nothing instead of failing.
            if (OwningTest == null)
                return Enumerable.Empty<ITestResource>();

            return OwningTest.GetAvailableTestResources(this);
        }

        /// <summary>
        /// Gets the parents (for actions) or lanes (for assertions) that preceed this test element.
        /// </summary>
        public IEnumerable<ITestElement> GetPrecedingElements()
        {
            // With no owning test there is nothing before this assertion, and the result is empty.
            if (OwningTest == null)
                return Enumerable.Empty<ITestElement>();

            return OwningTest.GetPrecedingElements(this);
        }

        /// <summary>
        /// Finds all test elements (Actions or Assertions) that depend on this test element. This
        /// does not include dependencies calculated by providing preceding elements.
        /// </summary>
        /// <returns>All test elements that have a direct dependency on this test element.</returns>
        public IEnumerable<ITestElement> FindDependentElements()
        {
            // Default is the empty enumerable, since assertions never need to use resource bundled.
            yield break;
        }

        /// <summary>
        /// Finds all elements in the <see cref="ITestElement.GetPrecedingElements"/> that have a <see cref="ITestElement.FindDependentElements"/> depending on this <see cref="ITestElement"/>.
        /// </summary>
        public IEnumerable<ITestElement> FindSourceElements()
        {
            // A preceding element counts as a source only when its own dependents include this
            // assertion's unique ID. With no owning test the preceding list is empty, so this is
            // empty too.
            return GetPrecedingElements()
                .Where(precedingElement => precedingElement
                    .FindDependentElements()
                    .Select(x => x.UniqueId)
                    .Contains(UniqueId));
        }

        #endregion

        #region IErrorHandlerParent members

        /// <summary>
        /// Gets the error configuration for this element.
        /// </summary>
        public ITestElementErrorConfiguration ErrorConfiguration
        {
            get { return errorConfiguration; }
        }

        /// <summary>
        /// Indicates whether this test element generated code that can throw exceptions.
        /// </summary>
        public bool ThrowsException
        {
            // Code counts as throwing as soon as at least one expected exception type is
            // configured; an empty list means false.
            get { return errorConfiguration.ExpectedExceptionTypes.Any(); }
        }
        #endregion

        #region IXElementSerializable Members

        /// <summary>
        /// Converts the component instance to an XML element.
        /// </summary>
        /// <returns>A new representation of the component instance.</returns>
        public XElement ToXElement()
        {
            var result = new XElement(XmlTagName);

            // The child order written here is type ID, creation parameters, error configuration,
            // optional annotations, then the subclass data; reading looks children up by name, so
            // that order is not relied on.
            result.Add(UniqueTypeId.ToXAttribute("uniqueTypeId"));
            result.Add(CreationParameters.ToXElement());
            result.Add(ErrorConfiguration.ToXElement());

            // The annotations element is left out when the list is empty; loading must therefore
            // accept a missing element.
            if (Annotations.Any())
                result.Add(Annotations.ToXElement(AnnotationsElementName));

            // Subclasses append their own data last, into the same element, after the shared base
            // content.
            AddToXElement(result);

            return result;
        }

        /// <summary>
        /// Initializes the component instance from its XML representation.
        /// </summary>
        /// <param name="element">The XML representation of the component instance.</param>
        /// <exception cref="ArgumentNullException">The <paramref name="element"/> is null.</exception>
        /// <exception cref="InvalidDataException">The XML representation in <paramref name="element"/> is malformed.</exception>
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly",
            MessageId = "uniqueTypeId", Justification = "Is correct.")]
        public void FromXElement(XElement element)
        {
            if (element == null)
                throw new ArgumentNullException("element");

            // Creation parameters are restored before the type ID is checked, so a bad element can
            // still leave the parameters partly overwritten when the exception below is thrown.
            CreationParameters.FromXElement(element);

            // A missing or unparsable unique type ID is treated as malformed data and stops the
            // load before annotations and error settings are read.
            if (!element.ParseChildAttribute("uniqueTypeId", XAttributeParsers.Guid(x => UniqueTypeId = x)))
                throw new InvalidDataException(string.Format(CultureInfo.InvariantCulture,
                    "Could not parse {0} attribute from {1} element", "uniqueTypeId", element.Name));

            // Each stored annotation is read into a fresh instance and added to the existing list,
            // which fires the change notification for each item.
            element.DeserializeChildElements(AnnotationsElementName, Annotations, x => new Annotation());
            ErrorConfiguration.FromXElement(element);

            // Subclass data is read only after all shared base state has been restored, so it can
            // depend on that state.
            ReadFromXElement(element);
        }

        /// <summary>
        /// Indicates that the rethrow of new exceptions should not be existent.
        /// </summary>
        public virtual bool IsRethrowDisabled
        {
            get { return false; }
        }
        #endregion

        #region ITestObject Members

        /// <summary>
        /// Specifies the type of this test object.
        /// </summary>
        public sealed override TestObjectType TestObjectType
        {
            get { return TestObjectType.Assert; }
        }

        /// <summary>
        /// Gets the assertion type name.
        /// </summary>
        public sealed override string ComponentTypeName
        {
            get { return Strings.TestAssertion_ComponentTypeName_Assertion; }
        }
        #endregion

        /// <summary>
        /// Gets the list of annotations for this test assertion.
        /// </summary>
        public INotifiableList<IAnnotation> Annotations
        {
            get { return annotations; }
        }
    }
}
