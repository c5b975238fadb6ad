using System;
using System.Collections.Generic;
using System.Globalization;
using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssas;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract {
	/// <summary>
	/// Public class for reading AMO LevelCollection objects and copying data into a Carbon object.
	/// </summary>
	[System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
	public class AmoLevelCollection : AmoExtractBase {
		
		#region Standard Operations
		
		/// <summary>
		/// Reads the AMO LevelCollection provided for the carbon object values defined.
		/// </summary>
		/// <param name="originalObject">AMO LevelCollection containing the data to copy.</param>
		/// <param name="carbonObject">The Carbon object to populate with data.</param>
		/// <param name="filterProvider">Provides additional filtering for whether a property is copied.</param>
		/// <returns>Returns a Carbon object with the data from the provided AMO LevelCollection.</returns>
		/// <remarks>Please note that this method does not check on whether or not the originalObject parameter is null.</remarks>
		public static ICarbonObject Read(LevelCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount) {
			if (carbonObject == null) {
				throw new ArgumentNullException("carbonObject");
			}
			
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : LevelCollection", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));

			Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsFixedSize(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
			Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
			Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
						
			Logger.Info(String.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
			return carbonObject;
		}


		/// <summary>
		/// Reads the Count property on the original AMO LevelCollection into the carbon object.
		/// </summary>
		/// <param name="originalObject">AMO LevelCollection containing the data to copy.</param>
		/// <param name="carbonObject">The carbon object to copy data to.</param>
		/// <param name="filterProvider">Provides additional filtering for whether or not to copy a property.</param>
		/// <remarks>
		///		<para>
		///			Please note that on can specify custom filtering by setting filterProvider to a custom type that implements IFilterProvider.
		///		</para>
		///	</remarks>

		private static void ReadCount(LevelCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			
			CreateProperty(
				carbonObject,
				"Count",
				() => originalObject.Count,
				filterProvider);
                   }


		/// <summary>
		/// Reads the IsFixedSize property on the original AMO LevelCollection into the carbon object.
		/// </summary>
		/// <param name="originalObject">AMO LevelCollection containing the data to copy.</param>
		/// <param name="carbonObject">The carbon object to copy data to.</param>
		/// <param name="filterProvider">Provides additional filtering for whether or not to copy a property.</param>
		/// <remarks>
		///		<para>
		///			Please note that on can specify custom filtering by setting filterProvider to a custom type that implements IFilterProvider.
		///		</para>
		///	</remarks>

		private static void ReadIsFixedSize(LevelCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			
			CreateProperty(
				carbonObject,
				"IsFixedSize",
				() => originalObject.IsFixedSize,
				filterProvider);
                   }


		/// <summary>
		/// Reads the IsReadOnly property on the original AMO LevelCollection into the carbon object.
		/// </summary>
		/// <param name="originalObject">AMO LevelCollection containing the data to copy.</param>
		/// <param name="carbonObject">The carbon object to copy data to.</param>
		/// <param name="filterProvider">Provides additional filtering for whether or not to copy a property.</param>
		/// <remarks>
		///		<para>
		///			Please note that on can specify custom filtering by setting filterProvider to a custom type that implements IFilterProvider.
		///		</para>
		///	</remarks>

		private static void ReadIsReadOnly(LevelCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			
			CreateProperty(
				carbonObject,
				"IsReadOnly",
				() => originalObject.IsReadOnly,
				filterProvider);
                   }


		/// <summary>
		/// Reads the IsSynchronized property on the original AMO LevelCollection into the carbon object.
		/// </summary>
		/// <param name="originalObject">AMO LevelCollection containing the data to copy.</param>
		/// <param name="carbonObject">The carbon object to copy data to.</param>
		/// <param name="filterProvider">Provides additional filtering for whether or not to copy a property.</param>
		/// <remarks>
		///		<para>
		///			Please note that on can specify custom filtering by setting filterProvider to a custom type that implements IFilterProvider.
		///		</para>
		///	</remarks>

		private static void ReadIsSynchronized(LevelCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) {
			
			CreateProperty(
				carbonObject,
				"IsSynchronized",
				() => originalObject.IsSynchronized,
				filterProvider);
                   }


		/// <summary>
		/// Reads the Item property on the original AMO LevelCollection into the carbon object.
		/// </summary>
		/// <param name="originalObject">AMO LevelCollection containing the data to copy.</param>
		/// <param name="carbonObject">The carbon object to copy data to.</param>
		/// <param name="filterProvider">Provides additional filtering for whether or not to copy a property.</param>
		/// <remarks>
		///		<para>
		///			Please note that on can specify custom filtering by setting filterProvider to a custom type that implements IFilterProvider.
		///		</para>
		///	</remarks>

		private static void ReadItem(LevelCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver) {
			
			CreateCollection<Level>(
				originalObject,
				carbonObject,
				AmoLevel.Read,
				item => item.Name,
				filterProvider,
				reporter,
				referenceResolver);
                   }


		#endregion

		#region Dynamic Child Node Operations

		/// <summary>
		/// Browses an instance of LevelCollection
		/// </summary>
		/// <param name="originalObject">LevelCollection containing the data to Browse.</param>
		/// <param name="parent">The DynamicCarbonObjectNode object to browse data into.</param>
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(LevelCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames) {
            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();

			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : LevelCollection", parent.ObjectName));

			Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
						
			Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
			return nodes;
		}
        
		private static void BrowseItem(LevelCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
			
			AddDynamicCollectionNodes<Level>(
					originalObject,
					parent,
					nodes,
					item => item.Name,
					excludedTypeNames,
					AmoLevel.ReadDynamicNodes);                    
		}
		#endregion
	}
}
