namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using global::System;
    using global::System.Collections.Generic;
    using global::System.Globalization;
    using global::System.CodeDom.Compiler;
    using global::System.Reflection;
    using global::System.Text;
    using global::GarbeNix.CarbonFramework;
    using global::GarbeNix.CarbonFramework.Providers;
    using global::System.Collections;
    using global::System.Data;
    
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDataTableCollection : AmoExtractBase
    {
        public static ICarbonObject Read(DataTableCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null) { throw new ArgumentNullException("carbonObject"); }
        
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DataTableCollection", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
                  
            Extract(() => ReadCount(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsReadOnly(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsSynchronized(originalObject, carbonObject, filterProvider));
            Extract(() => ReadItem(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
                     
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
                
        private static void ReadCount(DataTableCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Int32>(carbonObject
                                 , "Count"
                                 , () => originalObject.Count
                                 , filterProvider);
        }
        
        private static void ReadIsReadOnly(DataTableCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Boolean>(carbonObject
                                 , "IsReadOnly"
                                 , () => originalObject.IsReadOnly
                                 , filterProvider);
        }
        
        private static void ReadIsSynchronized(DataTableCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty<Boolean>(carbonObject
                                 , "IsSynchronized"
                                 , () => originalObject.IsSynchronized
                                 , filterProvider);
        }
        
        private static void ReadItem(DataTableCollection originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateCollection<global::System.Data.DataTable>(originalObject
                                                          , carbonObject
                                                          , new CarbonConverter<global::System.Data.DataTable>(AmoDataTable.Read)
                                                          , item => item.TableName
                                                          , filterProvider, reporter, referenceResolver);
        }
        
        #region Dynamic Children
        public static global::System.Collections.Generic.IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(DataTableCollection originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames)
        {
            bool acceptingChildren = true;
            
            var nodes = new List<DynamicCarbonObjectNode>();
            
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DataTableCollection", parent.ObjectName));
            if (acceptingChildren == false) { return nodes; }
            
            Extract(() => BrowseItem(originalObject, parent, excludedTypeNames, nodes));
                        
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }
        
        private static void BrowseItem(DataTableCollection originalObject, DynamicCarbonObjectNode parent, ISet<String> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicCollectionNodes<global::System.Data.DataTable>(originalObject
                                                                    , parent
                                                                    , nodes
                                                                    , item => item.TableName
                                                                    , excludedTypeNames, AmoDataTable.ReadDynamicNodes);
        }
        
        #endregion
    }
}
