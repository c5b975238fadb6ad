namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
	#region Using Directives

	using Microsoft.AnalysisServices;
	using GarbeNix.CarbonFramework;
	using GarbeNix.CarbonFramework.Providers;
	using System;
	using System.CodeDom.Compiler;
	using System.Collections.Generic;
	using System.Globalization;

	#endregion

	/// <summary>
	/// Manages extraction of a relationship object.
	/// </summary>
	[GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoRelationship : AmoExtractBase
	{
		#region Methods

		/// <summary>
		/// Reads the specified relationship extract settings.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <param name="reporter">The reporter.</param>
		/// <param name="referenceResolver">The reference resolver.</param>
		/// <param name="itemIndex">Current item index during item reading.</param>
		/// <param name="itemsCount">The number of items for item reading.</param>
		/// <returns>
		/// A carbon object instance loaded from the source relationship object.
		/// </returns>
		/// <exception cref="System.ArgumentNullException">carbonObject</exception>
		public static ICarbonObject Read(Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if (carbonObject == null)
				throw new ArgumentNullException("carbonObject");

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Relationship", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

			Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadFromRelationshipEnd(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadID(originalObject, carbonObject, filterProvider));
			Extract(() => ReadProcessingState(originalObject, carbonObject, filterProvider));
			Extract(() => ReadToRelationshipEnd(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
			Extract(() => ReadVisible(originalObject, carbonObject, filterProvider));

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}

		/// <summary>
		/// Reads the relationship annotations and attach it to the carbon object model.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <param name="reporter">The reporter.</param>
		/// <param name="referenceResolver">The reference resolver.</param>
		private static void ReadAnnotations(Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
		}

		/// <summary>
		/// Reads the relationship from relationship end and attach it to the carbon object model.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <param name="reporter">The reporter.</param>
		/// <param name="referenceResolver">The reference resolver.</param>
		private static void ReadFromRelationshipEnd(Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject(carbonObject, "FromRelationshipEnd", () => originalObject.FromRelationshipEnd, AmoRelationshipEnd.Read, filterProvider, reporter, referenceResolver);
		}

		/// <summary>
		/// Reads the relationship id property and attach it to the carbon object model.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		private static void ReadID(Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "ID", () => originalObject.ID, filterProvider);
		}

		/// <summary>
		/// Reads the relationship processing state property and attach it to the carbon object model.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		private static void ReadProcessingState(Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "ProcessingState", () => originalObject.ProcessingState, filterProvider);
		}

		/// <summary>
		/// Reads the relationship to relationship end and attach it to the carbon object model.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		/// <param name="reporter">The reporter.</param>
		/// <param name="referenceResolver">The reference resolver.</param>
		private static void ReadToRelationshipEnd(Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject(carbonObject, "ToRelationshipEnd", () => originalObject.ToRelationshipEnd, AmoRelationshipEnd.Read, filterProvider, reporter, referenceResolver);
		}

		/// <summary>
		/// Reads the relationship visible property and attach it to the carbon object model.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="carbonObject">The carbon object.</param>
		/// <param name="filterProvider">The filter provider.</param>
		private static void ReadVisible(Relationship originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "Visible", () => originalObject.Visible, filterProvider);
		}

		#endregion Methods

		#region Dynamic Methods

		/// <summary>
		/// Reads the dynamic properties of the specified relationship.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="parent">The dynamic parent node.</param>
		/// <param name="excludedTypeNames">The excluded type names.</param>
		/// <returns>
		/// An enumeration of the dynamic relationship child nodes.
		/// </returns>
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Relationship originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			bool shouldAnalyze = true;
			var nodes = new List<DynamicCarbonObjectNode>();
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : Relationship", parent.ObjectName));
			if (!shouldAnalyze)
				return nodes;

			Extract(() => BrowseFromRelationshipEnd(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseToRelationshipEnd(originalObject, parent, excludedTypeNames, nodes));
			Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}

		/// <summary>
		/// Browses the from relationship end.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="parent">The parent.</param>
		/// <param name="excludedTypeNames">The excluded type names.</param>
		/// <param name="nodes">The nodes.</param>
		private static void BrowseFromRelationshipEnd(Relationship originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode(parent, nodes, "FromRelationshipEnd", () => originalObject.FromRelationshipEnd, excludedTypeNames, AmoRelationshipEnd.ReadDynamicNodes);
		}

		/// <summary>
		/// Browses the to relationship end.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="parent">The parent.</param>
		/// <param name="excludedTypeNames">The excluded type names.</param>
		/// <param name="nodes">The nodes.</param>
		private static void BrowseToRelationshipEnd(Relationship originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode(parent, nodes, "ToRelationshipEnd", () => originalObject.ToRelationshipEnd, excludedTypeNames, AmoRelationshipEnd.ReadDynamicNodes);
		}

		/// <summary>
		/// Browses the annotations.
		/// </summary>
		/// <param name="originalObject">The original object.</param>
		/// <param name="parent">The parent.</param>
		/// <param name="excludedTypeNames">The excluded type names.</param>
		/// <param name="nodes">The nodes.</param>
		private static void BrowseAnnotations(Relationship originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
		}

		#endregion
	}
}
