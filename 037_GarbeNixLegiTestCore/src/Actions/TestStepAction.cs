using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;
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

namespace GarbeNix.LegiTest.Core.Actions
{
   /// <summary>
   /// Describes an action which is being executed against a target base element in a unit test.
   /// </summary>
   public abstract class TestStepAction : TestObject, ITestStepAction
   {
      private const string _elementName = "TestStepAction";
      internal const string AnnotationsElementName = "Annotations";

      private ITest _owningTest;
      private ITestGroup _owningGroup;
      private readonly App.Validation.ErrorConfiguration _errorConfiguration;
      private readonly IOptionGroup _creationParameters;
      private readonly INotifiableList<IAnnotation> _annotations;

      /// <summary>
      /// Backing resource keys. The key is the option; the value is the last synchronized resource key.
      /// </summary>
      private readonly IDictionary<GeneratedResourceKeyOption, string> _resourceKeyValues = new Dictionary<GeneratedResourceKeyOption, string>();

      /// <summary>
      /// Initializes an instance of <see cref="TestStepAction"/>.
      /// </summary>
      /// <param name="uniqueTypeId">The unique id of the type of this action.</param>
      /// <param name="creationParameters">The parameters which were used to create the action.</param>
      /// <exception cref="ArgumentNullException"><paramref name="creationParameters"/> is null.</exception>
      protected TestStepAction(Guid uniqueTypeId, IOptionGroup creationParameters)
      {
         if (creationParameters == null) throw new ArgumentNullException("creationParameters");

         this.UniqueTypeId = uniqueTypeId;
         this._creationParameters = creationParameters;
         // Options that need their test element are pointed at this instance before anything else
         // reads them.
         this._creationParameters.OfType<ITestElementOption>().Each(x => x.SetAssociatedTestElement(this));

         // Each generated resource key is recorded at its starting value, so a later change can be
         // detected as a rename in RefactorResourceUsagesIfRequired.
         this._creationParameters.OfType<GeneratedResourceKeyOption>().Each(x => this._resourceKeyValues[x] = x.Value);

         _errorConfiguration = new App.Validation.ErrorConfiguration();
         this._annotations = new NotifiableList<IAnnotation>();
         // Changes to the annotation list are reported through the same notification path as the
         // step's other child collections.
         this.Annotations.CollectionChanged += this.ChildCollectionChangedWithNotification;
      }

      /// <summary>
      /// The unique TYPE identifier of this test step action.
      /// </summary>
      public Guid UniqueTypeId
      {
         get;
         private set;
      }

      /// <summary>
      /// Gets the name of the test step action type.
      /// </summary>
      public string UniqueTypeName
      {
         get { return ElementManager.GetElementName(this); }
      }

      /// <summary>
      /// Creates an instance of the user editor control.
      /// </summary>
      /// <returns>An instance of <see cref="ElementEditor"/> or null if the element doesn't use a visual editor control.</returns>
      public virtual ElementEditor CreateUserEditorControl()
      {
         return null;
      }

      /// <summary>
      /// Lists the properties which can be parameterized in action.
      /// </summary>
      public virtual System.Collections.Generic.IEnumerable<string> ParameterizablePropertyNames
      {
         get { return Enumerable.Empty<string>(); }
      }

      public IOptionGroup CreationParameters
      {
         get { return _creationParameters; }
      }

      public IValidationResult ValidateEnteredParameters(IParameterProvider parameterProvider)
      {
         // Renamed keys are passed on to the steps that use them before validation runs, so the
         // duplicate check below sees the current key names.
         this.RefactorResourceUsagesIfRequired();

         var result = this.ValidateParameters(parameterProvider);

         //Check for duplicate resource creations.
         var generatedTestResourceKeys = new HashSet<string>(this.GeneratedTestResources.Select(x => x.ResourceKey));
         // If this step generates no resources there is nothing to compare, so the lookup of
         // available resources is skipped.
         if (generatedTestResourceKeys.Any())
         {
            // This keeps only the keys this step generates that already appear among the resources
            // available to it from earlier elements. Any such key means the step re-creates an
            // existing resource.
            var availableResourceKeys = new HashSet<string>(this.GetAvailableTestResources().Select(x => x.ResourceKey).Where(x => generatedTestResourceKeys.Contains(x)));
            if (availableResourceKeys.Any())
            {
               // The duplicate messages are added to any errors the subclass reported, sorted by
               // key so the order stays stable. The result is invalid even if the subclass
               // returned valid.
               result = ValidationResult.Invalid(result.ValidationErrorMessages.Concat(availableResourceKeys.OrderBy(x => x).Select(x => string.Format(CultureInfo.CurrentCulture, Strings.TestStepAction_ValidateEnteredParameters_ResourceAlreadyCreated, x))));
            }
         }

         // The result is stored on the element as well as returned, so callers that only read the
         // stored state see the duplicate errors too.
         this.SetValidationResult(result);

         return result;
      }

      private void RefactorResourceUsagesIfRequired()
      {
         // Renames are only pushed out when the step sits in a test or a group, because the other
         // elements are reached through the owner. Until then the stored keys keep their old
         // values, so the rename is still pending when the step is later attached and validated.
         if (this.OwningTest != null || this.OwningGroup != null)
         {
            List<KeyValuePair<string, string>> adjustedResourceKeyValues = null;
            // The dictionary is copied with ToList because entries are overwritten inside the
            // loop, and a Dictionary enumerator throws if the dictionary changes during
            // enumeration.
            foreach (var keyValue in this._resourceKeyValues.ToList())
            {
               var oldKey = keyValue.Value;
               var currentKey = keyValue.Key.Value;
               // The stored value is the key from the last sync and the option value is the
               // current one. A difference means the user renamed a generated resource, for
               // example "Rows" changed to "Rows2".
               if (oldKey != currentKey)
               {
                  if (adjustedResourceKeyValues == null) adjustedResourceKeyValues = new List<KeyValuePair<string, string>>();

                  adjustedResourceKeyValues.Add(new KeyValuePair<string, string>(oldKey, currentKey));

                  // The new key is recorded right away, so a second validation with no further
                  // edits finds no difference and changes nothing.
                  this._resourceKeyValues[keyValue.Key] = currentKey;
               }
            }

            if (adjustedResourceKeyValues?.Count > 0)
            {
               var sourceElements = this.OwningTest != null ? this.OwningTest.GetAllElements() : this.OwningGroup.GetAllElements();

               // Elements are matched on the old keys, since the steps that consume the resource
               // still hold the name from before the rename.
               var changedResourceKeys = new HashSet<string>(adjustedResourceKeyValues.Select(x => x.Key));

               // The options are gathered once, before any values change. After the first rename
               // is applied, a consumer no longer reports the old key, so filtering again would
               // miss it.
               var testResourceOptions = sourceElements.Where(x => x.GetUsedResourceKeys().Any(resourceKey => changedResourceKeys.Contains(resourceKey))).SelectMany(x => x.CreationParameters.OfType<TestResourceOption>()).ToList();

               // Each rename only changes options whose value equals its old key. Swapping two
               // keys, A to B and B to A, can therefore let a later pair rewrite an option an
               // earlier pair has just set.
               foreach (var adjustedResourceKeyValue in adjustedResourceKeyValues)
               {
                  // The query is lazy and runs in the Each on the next line.
                  var targetOptions = testResourceOptions.Where(x => x.Value == adjustedResourceKeyValue.Key);

                  targetOptions.Each(x => x.Value = adjustedResourceKeyValue.Value);
               }
            }
         }
      }

      /// <summary>
      /// Gets the owning test.
      /// </summary>
      /// <value>The owning test.</value>
      public ITest OwningTest
      {
         get { return this._owningTest; }
         set
         {
            this._owningTest = value;

            // When both owners are set, the test wins over the group as the parent. Parent is
            // reset in both setters so that either order of assignment gives the same result.
            Parent = (ITestObject)this._owningTest ?? this._owningGroup;
         }
      }

      /// <summary>
      /// Gets or sets the owning group.
      /// </summary>
      /// <value>The owning group.</value>
      public ITestGroup OwningGroup
      {
         get { return this._owningGroup; }
         set
         {
            this._owningGroup = value;

            Parent = (ITestObject)this._owningTest ?? this._owningGroup;
         }
      }

      public IEnumerable<ITestResource> GetAvailableTestResources()
      {
         // A step with no owner sees no resources, and the duplicate check then reports nothing.
         if (this.OwningTest == null && this.OwningGroup == null) return Enumerable.Empty<ITestResource>();

         return this.OwningTest != null ? this.OwningTest.GetAvailableTestResources(this) : this.OwningGroup.GetAvailableTestResources(this);
      }

      /// <summary>
      /// Gathers the test elements which occur before this test step action within the owning test.
      /// </summary>
      /// <returns>An enumerable list of test elements in test order.</returns>
      public IEnumerable<ITestElement> GetPrecedingElements()
      {
         if (this.OwningTest == null && this.OwningGroup == null) return Enumerable.Empty<ITestElement>();

         return this.OwningTest != null ? this.OwningTest.GetPrecedingElements(this) : this.OwningGroup.GetPrecedingElements(this);
      }

      /// <summary>
      /// Gathers the test elements which require this test element to already be generated.
      /// Note: A destructive action is no longer necessarily destructive. For multi-iteration test executions, the test element would not be destructive.
      /// Therefore, this function is based on explicit dependency rather than destructive testing.
      /// </summary>
      /// <returns>An enumerable list of test elements which depend on this test element.</returns>
      public IEnumerable<ITestElement> FindDependentElements()
      {
         if (this.OwningTest == null && this.OwningGroup == null) return Enumerable.Empty<ITestElement>();

         var sourceElements = this.OwningTest != null ? this.OwningTest.GetAllElements() : this.OwningGroup.GetAllElements();

         var resourceKeys = new HashSet<string>(this.GeneratedTestResources.Select(x => x.ResourceKey));

         // Dependency is based on shared resource keys: an element depends on this step when it
         // uses any key this step generates. The result is a lazy query over the owner's elements.
         return sourceElements.Where(x => x.GetUsedResourceKeys().Any(resourceKey => resourceKeys.Contains(resourceKey)));
      }

      /// <summary>
      /// Gathers any test elements that this action uses directly.
      /// Note: This does not list all sources indirectly used by this action.
      /// E.g. If a Query Database is generated using a Number Generator and this group action is a dependent element of that Query Database,
      /// this function would not list the Number Generator as a source element directly for this action.
      /// </summary>
      /// <returns>An enumerable list of test elements that are sources of generated test resources.</returns>
      public IEnumerable<ITestElement> FindSourceElements()
      {
         // This asks each preceding element for its dependents and keeps those that list this step
         // by UniqueId. Its cost grows with the number of preceding elements times the size of the
         // test.
         return this.GetPrecedingElements().Where(precedingElement => precedingElement.FindDependentElements().Select(x => x.UniqueId).Contains(this.UniqueId));
      }

      /// <summary>
      /// Gets the error configuration for this test step action.
      /// </summary>
      public ITestElementErrorConfiguration ErrorConfiguration
      {
         get { return _errorConfiguration; }
      }

      /// <summary>
      /// Gets whether this element has been configured to handle an exception automatically.
      /// </summary>
      public bool ThrowsException
      {
         get { return _errorConfiguration.ExpectedExceptionTypes.Any(); }
      }

      /// <summary>
      /// Serializes the element to an xml element.
      /// </summary>
      /// <returns>The serialized xml element.</returns>
      public virtual XElement ToXElement()
      {
         var xElement = new XElement(_elementName);

         xElement.Add(UniqueTypeId.ToXAttribute("uniqueTypeId"));
         xElement.Add(this._creationParameters.ToXElement());
         xElement.Add(this._errorConfiguration.ToXElement());

         // The annotations element is written only when there is at least one annotation. On
         // reading, a missing element is handled by the same deserialization helper.
         if (this.Annotations.Any()) xElement.Add(this.Annotations.ToXElement(AnnotationsElementName));

         // Subclasses add their own content last, after the shared children, through
         // AddToXElement.
         AddToXElement(xElement);

         return xElement;
      }

      /// <summary>
      /// Deserializes the element based on the information contained within an xml element.
      /// </summary>
      /// <param name="element">The xml element containing the serialized information.</param>
      /// <exception cref="ArgumentNullException"><paramref name="element"/> is null.</exception>
      /// <exception cref="InvalidDataException">The element cannot be parsed from the xml element.</exception>
      [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "uniqueTypeId", Justification = "Is correct.")]
      public virtual void FromXElement(XElement element)
      {
         if (element == null) throw new ArgumentNullException("element");

         _creationParameters.FromXElement(element);
         // The creation parameters are read from the element before the type id. A missing or
         // unreadable uniqueTypeId stops loading with InvalidDataException.
         if (!element.ParseChildAttribute("uniqueTypeId", XAttributeParsers.Guid(x => UniqueTypeId = x))) throw new InvalidDataException(string.Format(CultureInfo.InvariantCulture, Strings.TestStepAction_FromXElement_Could_not_parse__0__attribute_from__1__element, "uniqueTypeId", element.Name));

         element.DeserializeChildElements(AnnotationsElementName, this.Annotations, x => new Annotation());

         this._errorConfiguration.FromXElement(element);

         // The baseline keys are taken again from the loaded option values. Without this step,
         // values set during construction would make every loaded key look renamed.
         this._creationParameters.OfType<GeneratedResourceKeyOption>().Each(x => this._resourceKeyValues[x] = x.Value);

         // The subclass reads its own data last, when the shared state is already restored.
         this.ReadFromXElement(element);
      }

      public sealed override TestObjectType TestObjectType
      {
         get { return TestObjectType.Action; }
      }

      public sealed override string ComponentTypeName
      {
         get { return Strings.TestStepAction_ComponentTypeName_Action; }
      }

      public INotifiableList<IAnnotation> Annotations => this._annotations;

      public abstract IEnumerable<System.CodeDom.CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context);

      /// <summary>
      /// Core implementation (to be handled by sub-classes) for validation.
      /// </summary>
      protected abstract IValidationResult ValidateParameters(IParameterProvider parameterProvider);

      /// <summary>
      /// Lists the unique ids of all assets used by this action.
      /// </summary>
      public abstract IEnumerable<Guid> GetUsedAssetUniqueIds();

      public abstract IEnumerable<ITestResource> GeneratedTestResources
      {
         get;
      }
   }
}
