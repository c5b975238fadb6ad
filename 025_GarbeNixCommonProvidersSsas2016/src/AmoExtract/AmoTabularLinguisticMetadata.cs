namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.Globalization;
	using System.Linq;
	using GarbeNix.CarbonFramework;
	using GarbeNix.CarbonFramework.Providers;
	
	/// <summary>
	/// This class provides the methods to read from an instance of <see cref="Microsoft.AnalysisServices.Tabular.LinguisticMetadata" />.
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoTabularLinguisticMetadata : AmoExtractBase
	{		
		/// <summary>
		/// Reads the information from <see cref="Microsoft.AnalysisServices.Tabular.LinguisticMetadata" />.
		/// </summary>
		/// <param name="originalObject">The original object to read.</param>
		/// <param name="carbonObject">The carbon object that we are building on.</param>
		/// <param name="filterProvider">The optional usage filters.</param>
		/// <param name="reporter">An optional progress reporter.</param>
		/// <param name="referenceResolver">An optional reference resolver.</param>
		/// <param name="itemIndex">The 1-based index number of the item being extracted from a collection.</param>
		/// <param name="itemsCount">The total number of items in the collection being extracted.</param>
		/// <returns>The carbon object recieved as a parameter.</returns>
		public static ICarbonObject Read(Microsoft.AnalysisServices.Tabular.LinguisticMetadata originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if (carbonObject == null) { throw new ArgumentNullException("carbonObject"); }
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularLinguisticMetadata", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));			
			
			Extract(() => { ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver); });
			Extract(() => { ReadContent(originalObject, carbonObject, filterProvider); });
			Extract(() => { ReadCulture(originalObject, carbonObject, filterProvider, reporter, referenceResolver); });
			Extract(() => { ReadIsRemoved(originalObject, carbonObject, filterProvider); });
			Extract(() => { ReadModifiedTime(originalObject, carbonObject, filterProvider); });
			Extract(() => { ReadObjectType(originalObject, carbonObject, filterProvider); });

			
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			
			return carbonObject;
		}

		/// <summary>
		/// Read the value of the Annotations property of a <see cref="Microsoft.AnalysisServices.Tabular.LinguisticMetadata" />, create a carbon object with the same name and copy child objects and properties from the amo object's property value. 
		/// </summary>
		/// <param name="originalObject">The original object whose property is read.</param>
		/// <param name="carbonObject">The carbon object that we are building on.</param>
		/// <param name="filterProvider">The optional usage filters.</param>
		/// <param name="reporter">An optional progress reporter.</param>
		/// <param name="referenceResolver">An optional reference resolver.</param>
		private static void ReadAnnotations(Microsoft.AnalysisServices.Tabular.LinguisticMetadata originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject<Microsoft.AnalysisServices.Tabular.LinguisticMetadataAnnotationCollection>(carbonObject, "Annotations", () => originalObject.Annotations, AmoTabularLinguisticMetadataAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
		}

		/// <summary>
		/// Read the value of the Content property of a <see cref="Microsoft.AnalysisServices.Tabular.LinguisticMetadata" />, create a carbon property with the same name and data type, assign it the same value as the amo object's property and add it to the carbon parent. 
		/// </summary>
		/// <param name="originalObject">The original object whose property is read.</param>
		/// <param name="carbonObject">The carbon object that we are building on.</param>
		/// <param name="filterProvider">The optional usage filters.</param>
		private static void ReadContent(Microsoft.AnalysisServices.Tabular.LinguisticMetadata originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{			
			CreateProperty<String>(carbonObject, "Content", () => originalObject.Content, filterProvider);
		}

		/// <summary>
		/// Read the value of the Culture property of a <see cref="Microsoft.AnalysisServices.Tabular.LinguisticMetadata" />, create a carbon object with the same name and copy child objects and properties from the amo object's property value. 
		/// </summary>
		/// <param name="originalObject">The original object whose property is read.</param>
		/// <param name="carbonObject">The carbon object that we are building on.</param>
		/// <param name="filterProvider">The optional usage filters.</param>
		/// <param name="reporter">An optional progress reporter.</param>
		/// <param name="referenceResolver">An optional reference resolver.</param>
		private static void ReadCulture(Microsoft.AnalysisServices.Tabular.LinguisticMetadata originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject<Microsoft.AnalysisServices.Tabular.Culture>(carbonObject, "Culture", () => originalObject.Culture, AmoTabularCulture.Read, filterProvider, reporter, referenceResolver);
		}

		/// <summary>
		/// Read the value of the IsRemoved property of a <see cref="Microsoft.AnalysisServices.Tabular.LinguisticMetadata" />, create a carbon property with the same name and data type, assign it the same value as the amo object's property and add it to the carbon parent. 
		/// </summary>
		/// <param name="originalObject">The original object whose property is read.</param>
		/// <param name="carbonObject">The carbon object that we are building on.</param>
		/// <param name="filterProvider">The optional usage filters.</param>
		private static void ReadIsRemoved(Microsoft.AnalysisServices.Tabular.LinguisticMetadata originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{			
			CreateProperty<Boolean>(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
		}

		/// <summary>
		/// Read the value of the ModifiedTime property of a <see cref="Microsoft.AnalysisServices.Tabular.LinguisticMetadata" />, create a carbon property with the same name and data type, assign it the same value as the amo object's property and add it to the carbon parent. 
		/// </summary>
		/// <param name="originalObject">The original object whose property is read.</param>
		/// <param name="carbonObject">The carbon object that we are building on.</param>
		/// <param name="filterProvider">The optional usage filters.</param>
		private static void ReadModifiedTime(Microsoft.AnalysisServices.Tabular.LinguisticMetadata originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{			
			CreateProperty<DateTime>(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
		}

		/// <summary>
		/// Read the value of the ObjectType property of a <see cref="Microsoft.AnalysisServices.Tabular.LinguisticMetadata" />, create a carbon property with the same name and data type, assign it the same value as the amo object's property and add it to the carbon parent. 
		/// </summary>
		/// <param name="originalObject">The original object whose property is read.</param>
		/// <param name="carbonObject">The carbon object that we are building on.</param>
		/// <param name="filterProvider">The optional usage filters.</param>
		private static void ReadObjectType(Microsoft.AnalysisServices.Tabular.LinguisticMetadata originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{			
			CreateProperty<Microsoft.AnalysisServices.Tabular.ObjectType>(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
		}
		
		
		/// <summary>
		/// Read the dynamic information from an instance of <see cref="Microsoft.AnalysisServices.Tabular.LinguisticMetadata" />.
		/// </summary>
		/// <param name="originalObject">The original object to read.</param>
		/// <param name="parent">The dynamic node being built upon.</param>
		/// <param name="excludedTypeNames">The names of the types to exclude from collecting child nodes.</param>
		/// <returns>The dynamic collection being built.</returns>
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Tabular.LinguisticMetadata originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			var extractAllProperties = true;			
			var nodes = new List<DynamicCarbonObjectNode>();
			
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularLinguisticMetadata", parent.ObjectName));
			
			if (!extractAllProperties) { return nodes; }

			Extract(() => { BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes); });
			Extract(() => { BrowseCulture(originalObject, parent, excludedTypeNames, nodes); });
			
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

			return nodes;
		}
		
		/// <summary>
		/// Assign the value of <see cref="Microsoft.AnalysisServices.Tabular.LinguisticMetadata.Annotations" /> to a <see cref="DynamicCarbonObjectNode" />.
		/// </summary>
		/// <param name="originalObject">The original object from which to copy the value.</param>
		/// <param name="parent">The dynamic node being built upon.</param>
		/// <param name="excludedTypeNames">The names of the types to exclude from collecting child nodes.</param>
		/// <param name="nodes">The collection being populated to which the new node is added.</param>
		private static void BrowseAnnotations(Microsoft.AnalysisServices.Tabular.LinguisticMetadata originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoTabularLinguisticMetadataAnnotationCollection.ReadDynamicNodes);
		}

		/// <summary>
		/// Assign the value of <see cref="Microsoft.AnalysisServices.Tabular.LinguisticMetadata.Culture" /> to a <see cref="DynamicCarbonObjectNode" />.
		/// </summary>
		/// <param name="originalObject">The original object from which to copy the value.</param>
		/// <param name="parent">The dynamic node being built upon.</param>
		/// <param name="excludedTypeNames">The names of the types to exclude from collecting child nodes.</param>
		/// <param name="nodes">The collection being populated to which the new node is added.</param>
		private static void BrowseCulture(Microsoft.AnalysisServices.Tabular.LinguisticMetadata originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode(parent, nodes, "Culture", () => originalObject.Culture, excludedTypeNames, AmoTabularCulture.ReadDynamicNodes);
		}
		
	}
}
