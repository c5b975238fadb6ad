namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
	using System;
	using System.Collections.Generic;
	using System.Globalization;
	using Microsoft.AnalysisServices.Tabular;
	using GarbeNix.CarbonFramework;
	using GarbeNix.CarbonFramework.Providers;

	///<summary>
	///Defines an AmoExtractBase derived AMO class for the PerspectiveColumn type.
	///</summary>
	[System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoTabularPerspectiveColumn : AmoExtractBase
	{
		/// <summary>
		/// Reads a AMO PerspectiveColumn object from the AMO reader and converts it into carbon PerspectiveColumn values
		/// </summary>
		/// <param name="originalObject">The AMO Reader to convert</param>
		/// <param name="carbonObject">The Carbon representation of the AMO PerspectiveColumn</param>
		/// <param name="filterProvider">The filter provider to use</param>
		/// <param name="reporter">The progress reporter to use</param>
		/// <param name="referenceResolver">The reference resolver to use</param>
		/// <param name="itemIndex">The index of the item currently being processed</param>
		/// <param name="itemsCount">The total number of items to process</param>
		/// <returns>A populated carbon object from the AMO reader</returns>
		public static ICarbonObject Read(PerspectiveColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
		{
			if (carbonObject == null)
			{
				throw new System.ArgumentNullException("carbonObject");
			}

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : TabularPerspectiveColumn", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

			Extract(() => { ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver); });
			Extract(() => { ReadColumn(originalObject, carbonObject, referenceResolver); });
			Extract(() => { ReadIsRemoved(originalObject, carbonObject, filterProvider); });
			Extract(() => { ReadModifiedTime(originalObject, carbonObject, filterProvider); });
			Extract(() => { ReadName(originalObject, carbonObject, filterProvider); });
			Extract(() => { ReadObjectType(originalObject, carbonObject, filterProvider); });
			Extract(() => { ReadPerspectiveTable(originalObject, carbonObject, referenceResolver); });
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}
		
		private static void ReadAnnotations(PerspectiveColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
		{
			CreateObject(carbonObject, "Annotations", () => originalObject.Annotations, AmoTabularPerspectiveColumnAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
		}

		private static void ReadColumn(PerspectiveColumn originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
		{
			CreateDeferredReference(() => originalObject.Column, "Column", "Direct", carbonObject, referenceResolver);
		}

		private static void ReadIsRemoved(PerspectiveColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "IsRemoved", () => originalObject.IsRemoved, filterProvider);
		}

		private static void ReadModifiedTime(PerspectiveColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "ModifiedTime", () => originalObject.ModifiedTime, filterProvider);
		}

		private static void ReadName(PerspectiveColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
		}

		private static void ReadObjectType(PerspectiveColumn originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
		{
			CreateProperty(carbonObject, "ObjectType", () => originalObject.ObjectType, filterProvider);
		}

		private static void ReadPerspectiveTable(PerspectiveColumn originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver)
		{
			CreateDeferredReference(() => originalObject.PerspectiveTable, "PerspectiveTable", "Direct", carbonObject, referenceResolver);
		}



		/// <summary>
		/// Reads a AMO PerspectiveColumn object from the AMO reader and converts it into carbon PerspectiveColumn values
		/// </summary>
		/// <param name="originalObject">The AMO Reader to convert</param>
		/// <param name="parent">The parent node</param>
		/// <param name="excludedTypeNames">The list of excluded type names to use</param>
		/// <returns>A populated carbon object from the AMO reader</returns>
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(PerspectiveColumn originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
		{
			var includeDynamicProperties = true;

			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularPerspectiveColumn", parent.ObjectName));
			if (!includeDynamicProperties)
			{
				return nodes;
			}
			Extract(() => { BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes); });
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}

		private static void BrowseAnnotations(PerspectiveColumn originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
		{
			AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoTabularPerspectiveColumnAnnotationCollection.ReadDynamicNodes);
		}
	}
}
