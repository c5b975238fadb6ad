/*
 * Declares a test asset: a serializable, parameterizable object whose content is read from and
 * written to streams, written into a resource writer, and loaded into a named variable through
 * CodeDom statements. An asset belongs to an owning collection, can be moved or copied into
 * another collection, and can revalidate against a parameter provider.
 */
using System;
using System.Collections.Generic;
using System.CodeDom;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Resources;
using System.Windows;
using System.Windows.Controls;
using GarbeNix.Common.Serialization;

namespace GarbeNix.LegiTest.Contracts.Core
{
	public interface ITestAsset : IInstantiableComponent, IXElementSerializable, IParameterizableObject, ITestObject
	{
		Guid AssetGroupId { get; }
		string ResourceName { get; }
		Type StorageType { get; }
		bool IsContentLoaded { get; }

		[SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly", Justification="Required for owner setting.")]
		ITestAssetCollection OwningCollection { get; set; }

		void ReadContent(Stream stream);
		void WriteContent(Stream stream);
		void WriteResource(IResourceWriter writer);

		IEnumerable<CodeStatement> ReadToVariable(string variableName);

		void Revalidate(IParameterProvider parameterProvider);

		bool LockContentFile { get; set; }
		ITestAsset MoveTo(ITestAssetCollection targetContainer);
		/// <summary>
		/// The mapping takes Guid pairs, the same dictionary type that ITestObject.ChangeUniqueId
		/// accepts.
		/// </summary>
		ITestAsset CopyTo(ITestAssetCollection targetContainer, IDictionary<Guid, Guid> mappingDictionary);
		IEnumerable<ITestElement> FindDependentElements();
	}
}
