#pragma warning disable 1591
namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using System;
    using System.Collections.Generic;
    using System.CodeDom.Compiler;
    using System.Globalization;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Messages;
    using AMO = Microsoft.AnalysisServices;
    

    [GeneratedCodeAttribute("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDataSourceView : AmoExtractBase
    {
        private static void PreProcessCarbonObject(ref AMO.DataSourceView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount, ref bool cancel) 
        {
            reporter.RootMessageNode.Add(string.Format(CultureInfo.CurrentCulture, Common.Providers.Ssas.Properties.Resources.AmoDataSourceView_Reading_data_source_view___0_____1__of__2_____, new object[] {originalObject.Name, itemIndex + 1, itemsCount}), StatusMessageType.Information);
        }
        
        public static ICarbonObject Read(AMO.DataSourceView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount) 
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }
            
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : DataSourceView", carbonObject.Parent == null ? string.Empty : carbonObject.Parent.ObjectName, carbonObject.ObjectName));
            
            bool cancel = false;
            PreProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount, ref cancel);
            if (cancel)
            {
                ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
                    
                return carbonObject;
            }
            
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCreatedTimestamp(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDataSource(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadDataSourceID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            Extract(() => ReadID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsLoaded(originalObject, carbonObject, filterProvider));
            Extract(() => ReadLastSchemaUpdate(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadSchema(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadSiteID(originalObject, carbonObject, filterProvider));
            
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", carbonObject.ObjectName));
            return carbonObject;
        }
        
        private static void ReadAnnotations(AMO.DataSourceView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver) 
        {
            ProviderExtractBase.CreateObject(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadCreatedTimestamp(AMO.DataSourceView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) 
        {
            ProviderExtractBase.CreateProperty(carbonObject, "CreatedTimestamp", () => originalObject.CreatedTimestamp, filterProvider);
        }
        
        private static void ReadDataSource(AMO.DataSourceView originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver) 
        {
            ProviderExtractBase.CreateDeferredReference(() => originalObject.DataSource, "DataSource", "Direct", carbonObject, referenceResolver);
        }
        
        private static void ReadDataSourceID(AMO.DataSourceView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) 
        {
            ProviderExtractBase.CreateProperty(carbonObject, "DataSourceID", () => originalObject.DataSourceID, filterProvider);
        }
        
        private static void ReadDescription(AMO.DataSourceView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) 
        {
            ProviderExtractBase.CreateProperty(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }
        
        private static void ReadID(AMO.DataSourceView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) 
        {
            ProviderExtractBase.CreateProperty(carbonObject, "ID", () => originalObject.ID, filterProvider);
        }
        
        private static void ReadIsLoaded(AMO.DataSourceView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) 
        {
            ProviderExtractBase.CreateProperty(carbonObject, "IsLoaded", () => originalObject.IsLoaded, filterProvider);
        }
        
        private static void ReadLastSchemaUpdate(AMO.DataSourceView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) 
        {
            ProviderExtractBase.CreateProperty(carbonObject, "LastSchemaUpdate", () => originalObject.LastSchemaUpdate, filterProvider);
        }
        
        private static void ReadName(AMO.DataSourceView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) 
        {
            ProviderExtractBase.CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }
        
        private static void ReadParentServer(AMO.DataSourceView originalObject, ICarbonObject carbonObject, IReferenceResolver referenceResolver) 
        {
            ProviderExtractBase.CreateDeferredReference(() => originalObject.ParentServer, "ParentServer", "Direct", carbonObject, referenceResolver);
        }
        
        private static void ReadSchema(AMO.DataSourceView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver) 
        {
            ProviderExtractBase.CreateObject(carbonObject, "Schema", () => originalObject.Schema, AmoDataSet.Read, filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadSiteID(AMO.DataSourceView originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider) 
        {
            ProviderExtractBase.CreateProperty(carbonObject, "SiteID", () => originalObject.SiteID, filterProvider);
        }
        
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(AMO.DataSourceView originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames) 
        {
            var nodes = new List<DynamicCarbonObjectNode>();
            
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : DataSourceView", parent.ObjectName));
            
            Extract(() => BrowseSchema(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
            
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            
            return nodes;
        }
        
        private static void BrowseSchema(AMO.DataSourceView originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) 
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes, "Schema", () => originalObject.Schema, excludedTypeNames, AmoDataSet.ReadDynamicNodes);
        }
        
        private static void BrowseAnnotations(AMO.DataSourceView originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes) 
        {
            ProviderExtractBase.AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
        }
    }
}
#pragma warning restore 1591
