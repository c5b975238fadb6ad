using System;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Providers.Ssas2012.AmoExtract;
using System.Globalization;


namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract {
    /// <summary>
    /// Metadata extraction definition
    /// </summary>
	[System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoServerPropertyCollection : AmoExtractBase {
	    /// <summary>Extracts branch of data for this object.</summary>
        /// <param name="originalObject">Original object to be extracted from.</param>
        /// <param name="carbonObject">The root node corresponding to this object.</param>
        /// <param name="filterProvider">Filter provider, specifying which assets to include in the metadata extraction or null for all..</param>
        /// <param name="reporter">Progress reporter (optional).</param>
        /// <param name="referenceResolver">Reference resolver (optional).</param>
		/// <param name="itemIndex">Index of the item, if the object being read is the element of a collection.</param>
        /// <param name="itemsCount">Size of the collection this object is an element of.</param>
        /// <returns>Carbon Object corresponding to passed <paramref name="carbonObject"/> with children properly populated.</returns>
		/// <remarks>This method is not thread safe.</remarks>
		public static ICarbonObject Read( Microsoft.AnalysisServices.ServerPropertyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount ) {
            if (carbonObject == null) {
                throw new ArgumentNullException("carbonObject");
            }

			Logger.Info ( string.Format ( CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : ServerPropertyCollection", carbonObject.Parent == null ? String.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName ) );
            // reader for count field
			Extract ( () => ReadCount ( originalObject, carbonObject, filterProvider ) );
			// reader for collection
			Extract ( () => ReadItem ( originalObject, carbonObject, filterProvider, reporter, referenceResolver ) );
			Logger.Info ( string.Format ( CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName ) );
            return carbonObject;
        }
        
		private static void ReadCount( Microsoft.AnalysisServices.ServerPropertyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider ) {
			CreateProperty ( carbonObject, "Count", () => ( int ) ( originalObject.Count ), filterProvider );
        }

		
		private static void ReadItem( Microsoft.AnalysisServices.ServerPropertyCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver ) {
            int ItemIndex = 0;
			CreateCollection< Microsoft.AnalysisServices.ServerProperty >(originalObject, carbonObject, AmoServerProperty.Read, ( item ) => CreateLabel("Item", ref ItemIndex ), filterProvider, reporter, referenceResolver );
        }
        
		// Dynamic reader
		public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes( Microsoft.AnalysisServices.ServerPropertyCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames ) {
			bool loadAll = true;
			List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
		
			Logger.Info ( string.Format ( CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : ServerPropertyCollection", parent.ObjectName ) );
		
		    // test, whether to load dynamic properties anyhow
		    if (!loadAll) return nodes;

		    // read each of top-level-nodes from the original object
		    Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
			
			Logger.Info ( string.Format ( CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName ) );
			return nodes;
		}

		private static void BrowseItem( Microsoft.AnalysisServices.ServerPropertyCollection originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) {
            int ItemIndex = 0;
			AddDynamicCollectionNodes< Microsoft.AnalysisServices.ServerProperty >( originalObject, parent, nodes, ( item ) => CreateLabel ( "Item", ref ItemIndex ), excludedTypeNames, AmoServerProperty.ReadDynamicNodes );
		}
	}
}
