using System.ComponentModel;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Xml.Linq;
using System.Diagnostics.CodeAnalysis;
using System.Resources;
using System.CodeDom;
using GarbeNix.Common;
using GarbeNix.Common.Serialization;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.Common.Helper;
using GarbeNix.LegiTest.Core.Properties;
using GarbeNix.LegiTest.Core.Categories;

namespace GarbeNix.LegiTest.Core.Assets
{
	/// <summary>
	/// A placeholder asset.
	/// </summary>
	public class PlaceholderAsset : ITestAsset
	{
		/// <summary>
		/// Constructor
		/// </summary>
		public PlaceholderAsset()
		{
			// Both collections are created once and stay empty, since Revalidate does nothing.
			_validationErrors = new ObservableCollection<string>();
			_quickFixes = new ObservableCollection<IQuickFix>();
			// This default name is replaced by FromXElement, even with null when the name
			// attribute is missing.
			Name = "Placeholder";
			TestCategory = MiscellaneousTestCategory.Instance;
			IconGeometry = "F1M7,7L7,12.75C3.83,12.75,1.25,10.171,1.25,7L7,7 7,1.25C10.171,1.25,12.75,3.83,12.75,7z M7,0C3.134,0 0,3.133 0,7 0,10.865 3.134,14 7,14 10.865,14 14,10.865 14,7 14,3.133 10.865,0 7,0";
		}

		XElement _elementValue;
		string _name;
		string _oldName;

		/// <summary>
		/// See <see cref="ITestElement.Name" />
		/// </summary>
		public string Name
		{
			get { return _name; }
			set { _name = value; }
		}

		/// <summary>
		/// See <see cref="ITestElement.OldName" />
		/// </summary>
		public string OldName
		{
			get { return _oldName; }
			set { _oldName = value; }
		}

		/// <summary>
		/// See <see cref="ITestElement.UniqueId"/>
		/// </summary>
		public Guid UniqueId { get; private set; }

		/// <summary>
		/// See <see cref="ITestAsset.AssetGroupId" />
		/// </summary>
		public Guid AssetGroupId { get; private set; }

		/// <summary>
		/// See <see cref="ITestAsset.UniqueTypeId" />
		/// </summary>
		public Guid UniqueTypeId { get; private set; }

		/// <summary>
		/// See <see cref="ITestElement.UniqueTypeName" />
		/// </summary>
		public string UniqueTypeName { get { return Strings.ElementManager_Not_available; } }

		/// <summary>
		/// See <see cref="IXElementSerializable.ToXElement"/>
		/// </summary>
		public XElement ToXElement()
		{
			// Only the element passed to FromXElement can be returned. A placeholder that was
			// never deserialized has nothing to write back.
			if (_elementValue == null)
				throw new InvalidOperationException("Cannot serialize a placeholder asset that has not been deserialized.");

			return _elementValue;
		}

		/// <summary>
		/// See <see cref="IXElementSerializable.FromXElement"/>
		/// </summary>
		public void FromXElement(XElement element)
		{
			// The element is kept as it is, so ToXElement returns the same XElement. This
			// preserves content that this type cannot interpret.
			_elementValue = element;
			// These setters run only when the child attribute is parsed. The ids otherwise stay
			// Guid.Empty, and UniqueId then feeds ResourceName.
			element.ParseChildAttribute("uniqueId", XAttributeParsers.Guid(x => UniqueId = x));
			element.ParseChildAttribute("uniqueTypeId", XAttributeParsers.Guid(x => UniqueTypeId = x));
			element.ParseChildAttribute("groupId", XAttributeParsers.Guid(x => AssetGroupId = x));

			Name = element.GetChildAttributeValue("name");
		}

		/// <summary>
		/// See <see cref="ITestAsset"/>
		/// </summary>
		public string ResourceName
		{
			// The "N" format gives the id as 32 hex digits with no hyphens. Invariant culture
			// keeps the resource name the same on every machine.
			get { return string.Format(System.Globalization.CultureInfo.InvariantCulture, Strings.TestAsset_TestResource__0___1_, NameCleaner.GetCleanName(Name), UniqueId.ToString("N")); }
		}

		/// <summary>
		/// See <see cref="ITestAsset"/>
		/// </summary>
		public Type StorageType
		{
			// Throws instead of guessing, since the real asset type could not be loaded.
			get { throw new InvalidOperationException("Cannot determine storage type for a placeholder asset."); }
		}

		/// <summary>
		/// See <see cref="ITestAsset"/>
		/// </summary>
		public bool IsContentLoaded { get { return false; } }

		ITestAssetCollection _owningCollection;

		/// <summary>
		/// See <see cref="ITestAsset"/>
		/// </summary>
		[SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification = "Required for owner setting.")]
		public ITestAssetCollection OwningCollection
		{
			get { return _owningCollection; }
			set { _owningCollection = value; }

		}

		/// <summary>
		/// See <see cref="ITestAsset"/>
		/// </summary>
		public void ReadContent(Stream stream)
		{
		}

		/// <summary>
		/// See <see cref="ITestAsset"/>
		/// </summary>
		public void WriteContent(Stream stream)
		{
			// Raises the Name change before throwing, so listeners are notified even though the
			// write always fails.
			PropertyChanged.Raise(this, "Name");
			// Always throws, so callers that write every asset need to skip or handle
			// placeholders.
			throw new InvalidOperationException("Cannot write content for a placeholder asset.");
		}

		/// <summary>
		/// See <see cref="ITestAsset"/>
		/// </summary>
		public void WriteResource(IResourceWriter writer)
		{
			throw new InvalidOperationException("Cannot write resource for a placeholder asset.");
		}

		/// <summary>
		/// See <see cref="ITestAsset"/>
		/// </summary>
		public IEnumerable<CodeStatement> ReadToVariable(string variableName)
		{
			// No code is emitted for a placeholder. Code generation fails instead of producing a
			// variable with no content.
			throw new InvalidOperationException("Cannot emit code for a placeholder asset.");
		}

		/// <summary>
		/// See <see cref="ITestAsset"/>
		/// </summary>
		public void Revalidate(IParameterProvider parameterProvider)
		{
			// NO-OP
		}

		/// <summary>
		/// See <see cref="ITestAsset"/>
		/// </summary>
		public bool LockContentFile { get { return false; } set { } }

		/// <summary>
		/// See <see cref="IParameterizableObject"/>
		/// </summary>
		public IEnumerable<string> ParameterizablePropertyNames
		{
			get { yield break; }
		}

		/// <summary>
		/// See <see cref="ITestAsset"/>
		/// </summary>
		public ITestAsset MoveTo(ITestAssetCollection targetContainer)
		{
			// Callers get null instead of an exception and must check for it.
			return null; // cannot move a placeholder
		}

		/// <summary>
		/// See <see cref="ITestAsset" />
		/// </summary>
		public ITestAsset CopyTo(ITestAssetCollection targetContainer, IDictionary<Guid, Guid> mappingDictionary)
		{
			// The mapping dictionary is left unchanged, since no copy is made.
			return null; // cannot copy a placeholder
		}

		/// <summary>
		/// See <see cref="ITestAsset" />
		/// </summary>
		public IEnumerable<ITestElement> FindDependentElements()
		{
			yield break;
		}

		/// <summary>
		/// See <see cref="ITestAsset" />
		/// </summary>
		public bool IsValid { get { return false; } }

		/// <summary>
		/// See <see cref="ITestAsset" />
		/// </summary>
		public bool IsUnused { get; set; }

		/// <summary>
		/// See <see cref="ITestAsset" />
		/// </summary>
		public bool IsParameterized { get; set; }

		/// <summary>
		/// Property changed event. See <see cref="ITestAsset" />
		/// </summary>
		public event PropertyChangedEventHandler PropertyChanged;
		/// <summary>
		/// Sets the entities dirty flag
		/// </summary>
		public void SetDirty()
		{
			// Ignore dirty flag in placeholder
		}


		/// <summary>
		/// Changes the unique ids to new unique IDs
		/// </summary>
		/// <param name="mappingDictionary">A dictionary of old ids to new ids</param>
		public void ChangeUniqueId(IDictionary<Guid, Guid> mappingDictionary)
		{
			// Ignore change unique id in placeholder
		}

		/// <summary>
		/// Is Enabled See <see cref="ITestObject"/>
		/// </summary>
		public bool IsEnabled { get; set; }

		/// <summary>
		/// See <see cref="ITestObject" />
		/// </summary>
		public bool IsInvalidOrUnused
		{
			get
			{
				// Always true, together with IsValid always returning false, so a placeholder
				// always shows as invalid.
				return true;
			}
		}

		ITestObject _parent;

		/// <summary>
		/// See <see cref="ITestObject" />
		/// </summary>
		public ITestObject Parent { get { return _parent; } set { _parent = value; } }

		string _icon;

		/// <summary>
		/// See <see cref="ITestObject" />
		/// </summary>
		public string IconGeometry { get { return _icon; } set { _icon = value; } }

		ITestCategory _testCategory;

		/// <summary>
		/// See <see cref="ITestObject"/>
		/// </summary>
		public ITestCategory TestCategory { get { return _testCategory; } set { _testCategory = value; } }

		readonly ObservableCollection<string> _validationErrors;

		/// <summary>
		/// See <see cref="IInstantiableComponent"/>
		/// </summary>
		public ObservableCollection<string> ValidationErrors
		{
			get { return _validationErrors; }
		}

		readonly ObservableCollection<IQuickFix> _quickFixes;

		/// <summary>
		/// See <see cref="IInstantiableComponent"/>
		/// </summary>
		public ObservableCollection<IQuickFix> QuickFixes
		{
			get { return _quickFixes; }
		}

		/// <summary>
		/// See <see cref="IInstantiableComponent" />
		/// </summary>
		public string ComponentTypeName { get { return "Asset"; } }

		/// <summary>
		/// See <see cref="IInstantiableComponent" />
		/// </summary>
		public TestObjectType TestObjectType { get { return LegiTest.Contracts.Core.TestObjectType.Asset; } }

		/// <summary>
		/// See <see cref="INamedComponent" />
		/// </summary>
		public bool EditingName { get; set; }
	}
}
