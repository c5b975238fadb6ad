using System;
using System.Collections.Generic;
using System.Globalization;
using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssas;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract {
	/// <summary>
	/// Public class for reading AMO RelationshipEnd objects and copying data into a Carbon object.
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoRelationshipEnd : AmoExtractBase {
		
		#region Standard Operations
		
		/// <summary>
		/// Reads the AMO RelationshipEnd provided for the carbon object values defined.
		/// </summary>
		/// <param name="originalObject">AMO RelationshipEnd containing the data to copy.</param>
		/// <param name="carbonObject">The Carbon object to populate with data.</param>
		/// <param name="filterProvider">Provides additional filtering for whether a property is copied.</param>
		/// <returns>Returns a Carbon object with the data from the provided AMO RelationshipEnd.</returns>
		/// <remarks>Please note that this method does not check on whether or not the originalObject parameter is null.</remarks>
		public static ICarbonObject Read(RelationshipEnd originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount) {
			if (carbonObject == null) {
				throw new ArgumentNullException("carbonObject");
			}
			
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : RelationshipEnd", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

			Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadAttributes(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadDimensionID(originalObject, carbonObject, filterProvider));
			Extract(() => ReadMultiplicity(originalObject, carbonObject, filterProvider));
			Extract(() => ReadRole(originalObject, carbonObject, filterProvider));
			Extract(() => ReadTranslations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadVisualizationProperties(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
						
			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}


		/// <summary>
		/// Reads the Annotations property on the original AMO RelationshipEnd into the carbon object.
		/// </summary>
		/// <param name="originalObject">AMO RelationshipEnd containing the data to copy.</param>
		/// <param name="carbonObject">The carbon object to copy data to.</param>
		/// <param name="filterProvider">Provides additional filtering for whether or not to copy a property.</param>
		/// <remarks>
		///		<para>
		///			Please note that on can specify custom filtering by setting filterProvider to a custom type that implements IFilterProvider.
		///		</para>
		///	</remarks>

		private static void ReadAnnotations(RelationshipEnd originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver) {
			
			CreateObject(
				carbonObject,
				"Annotations",
				() => originalObject.Annotations,
				AmoAnnotationCollection.Read,
				filterProvider,
				reporter,
				referenceResolver);
                   }


		/// <summary>
		/// Reads the Attributes property on the original AMO RelationshipEnd into the carbon object.
		/// </summary>
		/// <param name="originalObject">AMO RelationshipEnd containing the data to copy.</param>
		/// <param name="carbonObject">The carbon object to copy data to.</param>
		/// <param name="filterProvider">Provides additional filtering for whether or not to copy a property.</param>
		/// <remarks>
		///		<para>
		///			Please note that on can specify custom filtering by setting filterProvider to a custom type that implements IFilterProvider.
		///		</para>
		///	</remarks>

		private static void ReadAttributes(RelationshipEnd originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver) {
			
			CreateObject(
				carbonObject,
				"Attributes",
				() => originalObject.Attributes,
				AmoRelationshipEndAttributeCollection.Read,
				filterProvider,
				reporter,
				referenceResolver);
                   }


		/// <summary>
		/// Reads the DimensionID property on the original AMO RelationshipEnd into the carbon object.
		/// </summary>
		/// <param name="originalObject">AMO RelationshipEnd containing the data to copy.</param>
		/// <param name="carbonObject">The carbon object to copy data to.</param>
		/// <param name="filterProvider">Provides additional filtering for whether or not to copy a property.</param>
		/// <remarks>
		///		<para>
		///			Please note that on can specify custom filtering by setting filterProvider to a custom type that implements IFilterProvider.
		///		</para>
		///	</remarks>

		private static void ReadDimensionID(RelationshipEnd originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			
			CreateProperty(
				carbonObject,
				"DimensionID",
				() => originalObject.DimensionID,
				filterProvider);
                   }


		/// <summary>
		/// Reads the Multiplicity property on the original AMO RelationshipEnd into the carbon object.
		/// </summary>
		/// <param name="originalObject">AMO RelationshipEnd containing the data to copy.</param>
		/// <param name="carbonObject">The carbon object to copy data to.</param>
		/// <param name="filterProvider">Provides additional filtering for whether or not to copy a property.</param>
		/// <remarks>
		///		<para>
		///			Please note that on can specify custom filtering by setting filterProvider to a custom type that implements IFilterProvider.
		///		</para>
		///	</remarks>

		private static void ReadMultiplicity(RelationshipEnd originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			
			CreateProperty(
				carbonObject,
				"Multiplicity",
				() => originalObject.Multiplicity,
				filterProvider);
                   }


		/// <summary>
		/// Reads the Role property on the original AMO RelationshipEnd into the carbon object.
		/// </summary>
		/// <param name="originalObject">AMO RelationshipEnd containing the data to copy.</param>
		/// <param name="carbonObject">The carbon object to copy data to.</param>
		/// <param name="filterProvider">Provides additional filtering for whether or not to copy a property.</param>
		/// <remarks>
		///		<para>
		///			Please note that on can specify custom filtering by setting filterProvider to a custom type that implements IFilterProvider.
		///		</para>
		///	</remarks>

		private static void ReadRole(RelationshipEnd originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			
			CreateProperty(
				carbonObject,
				"Role",
				() => originalObject.Role,
				filterProvider);
                   }


		/// <summary>
		/// Reads the Translations property on the original AMO RelationshipEnd into the carbon object.
		/// </summary>
		/// <param name="originalObject">AMO RelationshipEnd containing the data to copy.</param>
		/// <param name="carbonObject">The carbon object to copy data to.</param>
		/// <param name="filterProvider">Provides additional filtering for whether or not to copy a property.</param>
		/// <remarks>
		///		<para>
		///			Please note that on can specify custom filtering by setting filterProvider to a custom type that implements IFilterProvider.
		///		</para>
		///	</remarks>

		private static void ReadTranslations(RelationshipEnd originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver) {
			
			CreateObject(
				carbonObject,
				"Translations",
				() => originalObject.Translations,
				AmoTranslationCollection.Read,
				filterProvider,
				reporter,
				referenceResolver);
                   }


		/// <summary>
		/// Reads the VisualizationProperties property on the original AMO RelationshipEnd into the carbon object.
		/// </summary>
		/// <param name="originalObject">AMO RelationshipEnd containing the data to copy.</param>
		/// <param name="carbonObject">The carbon object to copy data to.</param>
		/// <param name="filterProvider">Provides additional filtering for whether or not to copy a property.</param>
		/// <remarks>
		///		<para>
		///			Please note that on can specify custom filtering by setting filterProvider to a custom type that implements IFilterProvider.
		///		</para>
		///	</remarks>

		private static void ReadVisualizationProperties(RelationshipEnd originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver) {
			
			CreateObject(
				carbonObject,
				"VisualizationProperties",
				() => originalObject.VisualizationProperties,
				AmoRelationshipEndVisualizationProperties.Read,
				filterProvider,
				reporter,
				referenceResolver);
                   }


		#endregion

		#region Dynamic Child Node Operations

		/// <summary>
		/// Browses an instance of RelationshipEnd
		/// </summary>
		/// <param name="originalObject">RelationshipEnd containing the data to Browse.</param>
		/// <param name="parent">The DynamicCarbonObjectNode object to browse data into.</param>
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(RelationshipEnd originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames) {
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : RelationshipEnd", parent.ObjectName));

			Extract(() => BrowseVisualizationProperties(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseAttributes(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseTranslations(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
						
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}
        
		private static void BrowseVisualizationProperties(RelationshipEnd originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
			
			AddDynamicNode(
					parent, 
					nodes,
					"VisualizationProperties",
					() => originalObject.VisualizationProperties,
					excludedTypeNames,
					AmoRelationshipEndVisualizationProperties.ReadDynamicNodes);								
                    
		}
		private static void BrowseAttributes(RelationshipEnd originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {

			AddDynamicNode(
					parent, 
					nodes,
					"Attributes",
					() => originalObject.Attributes,
					excludedTypeNames,
					AmoRelationshipEndAttributeCollection.ReadDynamicNodes);
		}
		private static void BrowseTranslations(RelationshipEnd originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {

			AddDynamicNode(
					parent, 
					nodes,
					"Translations",
					() => originalObject.Translations,
					excludedTypeNames,
					AmoTranslationCollection.ReadDynamicNodes);
		}
		private static void BrowseAnnotations(RelationshipEnd originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {

			AddDynamicNode(
					parent, 
					nodes,
					"Annotations",
					() => originalObject.Annotations,
					excludedTypeNames,
					AmoAnnotationCollection.ReadDynamicNodes);
		}
		#endregion
	}
}
