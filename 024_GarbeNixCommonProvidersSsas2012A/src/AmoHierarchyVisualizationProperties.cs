using System;
using System.Collections.Generic;
using System.Globalization;
using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssas;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract {
	/// <summary>
	/// Public class for reading AMO HierarchyVisualizationProperties objects and copying data into a Carbon object.
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoHierarchyVisualizationProperties : AmoExtractBase {
		
		#region Standard Operations
		
		/// <summary>
		/// Reads the AMO HierarchyVisualizationProperties provided for the carbon object values defined.
		/// </summary>
		/// <param name="originalObject">AMO HierarchyVisualizationProperties containing the data to copy.</param>
		/// <param name="carbonObject">The Carbon object to populate with data.</param>
		/// <param name="filterProvider">Provides additional filtering for whether a property is copied.</param>
		/// <returns>Returns a Carbon object with the data from the provided AMO HierarchyVisualizationProperties.</returns>
		/// <remarks>Please note that this method does not check on whether or not the originalObject parameter is null.</remarks>
		public static ICarbonObject Read(HierarchyVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount) {
			if (carbonObject == null) {
				throw new ArgumentNullException("carbonObject");
			}
			
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : HierarchyVisualizationProperties", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

			Extract(() => ReadContextualNameRule(originalObject, carbonObject, filterProvider));
			Extract(() => ReadFolderPosition(originalObject, carbonObject, filterProvider));
						
			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}


		/// <summary>
		/// Reads the ContextualNameRule property on the original AMO HierarchyVisualizationProperties into the carbon object.
		/// </summary>
		/// <param name="originalObject">AMO HierarchyVisualizationProperties containing the data to copy.</param>
		/// <param name="carbonObject">The carbon object to copy data to.</param>
		/// <param name="filterProvider">Provides additional filtering for whether or not to copy a property.</param>
		/// <remarks>
		///		<para>
		///			Please note that on can specify custom filtering by setting filterProvider to a custom type that implements IFilterProvider.
		///		</para>
		///	</remarks>

		private static void ReadContextualNameRule(HierarchyVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			
			CreateProperty(
				carbonObject,
				"ContextualNameRule",
				() => originalObject.ContextualNameRule,
				filterProvider);
                   }


		/// <summary>
		/// Reads the FolderPosition property on the original AMO HierarchyVisualizationProperties into the carbon object.
		/// </summary>
		/// <param name="originalObject">AMO HierarchyVisualizationProperties containing the data to copy.</param>
		/// <param name="carbonObject">The carbon object to copy data to.</param>
		/// <param name="filterProvider">Provides additional filtering for whether or not to copy a property.</param>
		/// <remarks>
		///		<para>
		///			Please note that on can specify custom filtering by setting filterProvider to a custom type that implements IFilterProvider.
		///		</para>
		///	</remarks>

		private static void ReadFolderPosition(HierarchyVisualizationProperties originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			
			CreateProperty(
				carbonObject,
				"FolderPosition",
				() => originalObject.FolderPosition,
				filterProvider);
                   }


		#endregion

		#region Dynamic Child Node Operations

		/// <summary>
		/// Browses an instance of HierarchyVisualizationProperties
		/// </summary>
		/// <param name="originalObject">HierarchyVisualizationProperties containing the data to Browse.</param>
		/// <param name="parent">The DynamicCarbonObjectNode object to browse data into.</param>
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(HierarchyVisualizationProperties originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames) {
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : HierarchyVisualizationProperties", parent.ObjectName));
						
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}
        
		#endregion
	}
}
