using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Xml.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.Core.Schema;

namespace App.Validation
{
	/// <summary>
	/// A test step action representing a placeholder, cannot be generated or edited (used when errors occur during deserialization).
	/// </summary>
	class PlaceholderTestStep : TestObject, ITestStepAction
	{
		XElement _rawXElement;
		readonly IOptionGroup _creationParameters;
		ITest _owningTest;
		ITestGroup _owningGroup;
		readonly INotifiableList<IAnnotation> _annotations = new NotifiableList<IAnnotation>();

		public PlaceholderTestStep()
		{
			_creationParameters = new OptionGroup("Placeholder", "Placeholder", "This test step cannot be edited.");
			Name = "Placeholder";
			TestCategory = MiscellaneousTestCategory.Instance;

			IconGeometry =
				"F1M7,7L7,12.75C3.83,12.75,1.25,10.171,1.25,7L7,7 7,1.25C10.171,1.25,12.75,3.83,12.75,7z M7,0C3.134,0 0,3.133 0,7 0,10.865 3.134,14 7,14 10.865,14 14,10.865 14,7 14,3.133 10.865,0 7,0";
		}

		#region ITestStepAction Members

		public IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
		{
			// A placeholder has no known behaviour to turn into test code, so any attempt to
			// generate from it fails loudly instead of producing nothing.
			throw new InvalidOperationException("Cannot emit code for a placeholder test step.");
		}

		public Guid UniqueTypeId { get; private set; }
		public string UniqueTypeName
		{
			get { return Strings.ElementManager_Not_available; }
		}
		public ElementEditor CreateUserEditorControl()
		{
			// A null editor means no editing UI is shown for this step.
			return null;
		}

		public IEnumerable<string> ParameterizablePropertyNames
		{
			get { yield break; }
		}

		public IOptionGroup CreationParameters
		{
			get { return _creationParameters; }
		}

		public IValidationResult ValidateEnteredParameters(IParameterProvider parameterProvider)
		{
			// Always invalid, so generation is refused at validation before CreateStatements could
			// be reached.
			return ValidationResult.Invalid("Placeholder test step is not valid for test generation");
		}

		#endregion

		#region IXElementSerializable Members

		public XElement ToXElement()
		{
			// A step only holds saved data after FromXElement has run, so there is nothing to
			// write back for one that was built directly.
			if (_rawXElement == null)
				throw new InvalidOperationException("Cannot serialize a placeholder test step that has not been deserialized.");

			// The stored element is returned as it is, with no rebuilding, so the output matches
			// what was loaded.
			return _rawXElement;
		}

		public void FromXElement(XElement element)
		{
			// UniqueTypeId is read from the saved element so it is kept on write-back; the element
			// itself is stored whole, so anything else in it survives unchanged.
			element.ParseChildAttribute("uniqueTypeId", XAttributeParsers.Guid(x => UniqueTypeId = x));
			_rawXElement = element;
		}

		#endregion

		#region ITestElement Members

		public ITest OwningTest
		{
			get { return _owningTest; }
			set { _owningTest = value; }
		}

		public IEnumerable<ITestResource> GetAvailableTestResources()
		{
			// A step not yet attached to a test has no resources to offer, so this yields an empty
			// sequence instead of failing.
			if (OwningTest == null)
				return Enumerable.Empty<ITestResource>();
			return OwningTest.GetAvailableTestResources(this);
		}

		/// <summary>
		/// The step has no known parameters, dependencies or assets, so the dependency queries
		/// below always yield nothing.
		/// </summary>
		public IEnumerable<ITestElement> GetPrecedingElements()
		{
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

		public ITestElementErrorConfiguration ErrorConfiguration { get { return global::App.Validation.ErrorConfiguration.Default; } }
		public bool ThrowsException { get { return false; } }

		#endregion

		#region IGenerationSource Members

		public IEnumerable<ITestResource> GeneratedTestResources
		{
			get { yield break; /* The action should never actually do anything. */ }
		}		
		#endregion

		#region ITestObject Members

		public ITestGroup OwningGroup
		{
			get { return _owningGroup; }
			set { _owningGroup = value; }
		}
		public sealed override TestObjectType TestObjectType
		{
			get { return TestObjectType.Action; }
		}

		public sealed override string ComponentTypeName
		{
			get { return "Action"; }
		}

		public INotifiableList<IAnnotation> Annotations
		{
			get { return _annotations; }
		}
		#endregion
	}
}
