/*
 * Extracts an AMO Tabular ColumnCollection. Read records the collection's Count and IsReadOnly,
 * then hands the columns to CreateCollection, with AmoTabularColumn.Read as the reader for each
 * item and the column's Name as the item selector. ReadDynamicNodes covers browsing: BrowseItem
 * calls AddDynamicCollectionNodes with the same Name selector and
 * AmoTabularColumn.ReadDynamicNodes, adding nodes to a list that is then returned. In both paths
 * the per-column work is handed to AmoTabularColumn, and each step runs in its own Extract call.
 */
namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract {
    /// <summary />
    [global::System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoTabularColumnCollection : AmoExtractBase {
        
        /// <summary />
        public static global::GarbeNix.CarbonFramework.ICarbonObject Read(
                    global::Microsoft.AnalysisServices.Tabular.ColumnCollection originalObject,
                    global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                    global::GarbeNix.CarbonFramework.IFilterProvider filterProvider,
                    global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter,
                    global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver,
                    int itemIndex,
                    int itemsCount
                    ) {

            // Checked before the log call, which dereferences carbonObject. originalObject is not
            // checked.
            if (carbonObject == null)
                throw new global::System.ArgumentNullException(nameof(carbonObject));

            // With no parent the prefix is empty. A collection named Columns under a parent named
            // Sales logs "Began Processing Object Sales.Columns : TabularColumnCollection".
            global::GarbeNix.CarbonFramework.Providers.ProviderExtractBase.Logger.Info(string.Format(
                        global::System.Globalization.CultureInfo.CurrentCulture,
                        "Began Processing Object {0}.{1} : TabularColumnCollection",
                        carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName,
                        carbonObject.ObjectName));

            #region Properties

            // The two collection properties are read before the items, each in a separate Extract
            // call.
            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
                        
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
             #endregion
                        
            #region Objects

            #endregion
                        
            #region Collections

            // The columns are handled after Count and IsReadOnly, in their own Extract call.
            // Unlike the properties, this step also receives reporter and referenceResolver.
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
                        #endregion
                        
            #region External References


            #endregion

            global::GarbeNix.CarbonFramework.Providers.ProviderExtractBase.Logger.Info(string.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            // The same carbonObject that was passed in is returned.
            return carbonObject;


        }

        private static void ReadCount(global::Microsoft.AnalysisServices.Tabular.ColumnCollection originalObject,
                global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                global::GarbeNix.CarbonFramework.IFilterProvider filterProvider
                            ) {

            // Count is passed as a deferred getter, so it reflects the collection when
            // CreateProperty invokes it. A table holding three columns at that moment gives 3.
            CreateProperty(carbonObject, "Count", () => originalObject.Count, filterProvider);

        }

        private static void ReadIsReadOnly(global::Microsoft.AnalysisServices.Tabular.ColumnCollection originalObject,
                global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                global::GarbeNix.CarbonFramework.IFilterProvider filterProvider
                            ) {

            // IsReadOnly is read from the collection, not from any single column.
            CreateProperty(carbonObject, "IsReadOnly", () => originalObject.IsReadOnly, filterProvider);

        }

        private static void ReadItem(
                global::Microsoft.AnalysisServices.Tabular.ColumnCollection originalObject,
                global::GarbeNix.CarbonFramework.ICarbonObject carbonObject,
                global::GarbeNix.CarbonFramework.IFilterProvider filterProvider,
                global::GarbeNix.CarbonFramework.Providers.IProgressReporter reporter,
                global::GarbeNix.CarbonFramework.Providers.IReferenceResolver referenceResolver
                            )
        {

            // The collection itself is passed directly, not through a getter.
            // AmoTabularColumn.Read is the reader for each column, and item => item.Name gives
            // CreateCollection each column's Name. Unlike Members in AmoGroup, no label string is
            // supplied.
            CreateCollection(
                        originalObject,
                        carbonObject,
                        AmoTabularColumn.Read,
                        item => item.Name,
                        filterProvider, 
                        reporter, 
                        referenceResolver);

        }

        /// <summary />
        public static global::System.Collections.Generic.IEnumerable<global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> ReadDynamicNodes(
            global::Microsoft.AnalysisServices.Tabular.ColumnCollection originalObject,
            global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent,
            global::System.Collections.Generic.ISet<string> excludedTypeNames
        ) {

            #region Custom Check to constrain AMO object.
            // storageMode is set to true, so the column browse below runs on every call.
            var storageMode = true;
            #endregion

            // A new list is created on each call. BrowseItem appends to it and this same instance
            // is returned.
            var nodes = new global::System.Collections.Generic.List<global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode>();
            // parent is dereferenced here without a check, so a null parent throws
            // NullReferenceException before any browsing.
            Logger.Info(string.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : TabularColumnCollection", parent.ObjectName));

            if (storageMode) {
                // The browse runs inside Extract, and the finish log follows it.
                Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));

                Logger.Info(string.Format(global::System.Globalization.CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            }
            // The list holds whatever AddDynamicCollectionNodes added. If the collection has no
            // columns, or nothing was added, the list is empty, not null.
            return nodes;

        }

        private static void BrowseItem(
                    global::Microsoft.AnalysisServices.Tabular.ColumnCollection originalObject,
                    global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode parent,
                    global::System.Collections.Generic.ISet<string> excludedTypeNames,
                    global::System.Collections.Generic.IList<global::GarbeNix.CarbonFramework.Providers.DynamicCarbonObjectNode> nodes){

            // Mirrors ReadItem on the browse side: each column is identified by item.Name, and
            // AmoTabularColumn.ReadDynamicNodes is passed as the method that yields that column's
            // own children. excludedTypeNames is passed through unchanged.
            AddDynamicCollectionNodes(
                        originalObject,
                        parent,
                        nodes,
                        item => item.Name,
                        excludedTypeNames,
                        AmoTabularColumn.ReadDynamicNodes);
        }
    }
    
}
