using Microsoft.AnalysisServices;
using System;
using System.Collections.Generic;
using System.Globalization;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.Messages;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using A = Microsoft.AnalysisServices;

    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoDataSource : AmoExtractBase
    {
        private static void PreProcessCarbonObject(
            ref A.DataSource originalObject,
            ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            ref IProgressReporter reporter,
            IReferenceResolver referenceResolver,
            int itemIndex,
            int itemsCount,
            ref bool cancel)
        {
            reporter.RootMessageNode.Add(
                string.Format(
                    CultureInfo.CurrentCulture,
                    Ssas.Properties.Resources.AmoDataSource_Reading_data_source___0_____1__of__2_____,
                    originalObject.Name,
                    itemIndex + 1,
                    itemsCount),
                StatusMessageType.Information);
        }

        public static GarbeNix.CarbonFramework.ICarbonObject Read(
            A.DataSource originalObject,
            GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver,
            int itemIndex,
            int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(
                string.Format(CultureInfo.CurrentCulture,
                    "Began Processing Object {0}.{1} : DataSource",
                    carbonObject.Parent == null ? string.Empty : (carbonObject.Parent.ObjectName),
                    carbonObject.ObjectName));

            bool cancel = false;
            PreProcessCarbonObject(
                ref originalObject,
                carbonObject,
                filterProvider,
                ref reporter,
                referenceResolver,
                    itemIndex,
                    itemsCount,
                    ref cancel);
                    
            if (cancel)
            {
                Logger.Info(
                    string.Format(
                        CultureInfo.CurrentCulture,
                        "Finished Processing Object {0}",
                        carbonObject.ObjectName));

                return carbonObject;
            }
             
            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadConnectionString(originalObject, carbonObject, filterProvider));
            Extract(() => ReadConnectionStringSecurity(originalObject, carbonObject, filterProvider));
            Extract(() => ReadCreatedTimestamp(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDataSourcePermissions(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            Extract(() => ReadID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadImpersonationInfo(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadIsLoaded(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsolation(originalObject, carbonObject, filterProvider));
            Extract(() => ReadLastSchemaUpdate(originalObject, carbonObject, filterProvider));
            Extract(() => ReadManagedProvider(originalObject, carbonObject, filterProvider));
            Extract(() => ReadMaxActiveConnections(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadParentServer(originalObject, carbonObject, referenceResolver));
            Extract(() => ReadQueryHints(originalObject, carbonObject, filterProvider));
            Extract(() => ReadQueryImpersonationInfo(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadSiteID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadTimeout(originalObject, carbonObject, filterProvider));

            Logger.Info(
                string.Format(
                    CultureInfo.CurrentCulture,
                    "Finished Processing Object {0}",
                    carbonObject.ObjectName));

            return carbonObject;
        }

        private static void ReadAnnotations(
            A.DataSource originalObject,
            GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver)
        {
            CreateObject(
                carbonObject,
                "Annotations",
                () => originalObject.Annotations,
                AmoAnnotationCollection.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }
        private static void ReadConnectionString(
            A.DataSource originalObject,
            GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "ConnectionString",
                () => originalObject.ConnectionString,
                filterProvider);
        }
        private static void ReadConnectionStringSecurity(
            A.DataSource originalObject,
            GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "ConnectionStringSecurity",
                () => originalObject.ConnectionStringSecurity,
                filterProvider);
        }
        private static void ReadCreatedTimestamp(
            A.DataSource originalObject,
            GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "CreatedTimestamp",
                () => originalObject.CreatedTimestamp,
                filterProvider);
        }
        private static void ReadDataSourcePermissions(
            A.DataSource originalObject,
            GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver)
        {
            CreateObject(
                carbonObject,
                "DataSourcePermissions",
                () => originalObject.DataSourcePermissions,
                AmoDataSourcePermissionCollection.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }
        private static void ReadDescription(
            A.DataSource originalObject,
            GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "Description",
                () => originalObject.Description,
                filterProvider);
        }
        private static void ReadID(
            A.DataSource originalObject,
            GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "ID",
                () => originalObject.ID,
                filterProvider);
        }
        private static void ReadImpersonationInfo(
            A.DataSource originalObject,
            GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver)
        {
            CreateObject(
                carbonObject,
                "ImpersonationInfo",
                () => originalObject.ImpersonationInfo,
                AmoImpersonationInfo.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }
        private static void ReadIsLoaded(
            A.DataSource originalObject,
            GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "IsLoaded",
                () => originalObject.IsLoaded,
                filterProvider);
        }
        private static void ReadIsolation(
            A.DataSource originalObject,
            GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "Isolation",
                () => originalObject.Isolation,
                filterProvider);
        }
        private static void ReadLastSchemaUpdate(
            A.DataSource originalObject,
            GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "LastSchemaUpdate",
                () => originalObject.LastSchemaUpdate,
                filterProvider);
        }
        private static void ReadManagedProvider(
            A.DataSource originalObject,
            GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "ManagedProvider",
                () => originalObject.ManagedProvider,
                filterProvider);
        }
        private static void ReadMaxActiveConnections(
            A.DataSource originalObject,
            GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "MaxActiveConnections",
                () => originalObject.MaxActiveConnections,
                filterProvider);
        }
        private static void ReadName(
            A.DataSource originalObject,
            GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "Name",
                () => originalObject.Name,
                filterProvider);
        }
        private static void ReadParentServer(
            A.DataSource originalObject,
            GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            IReferenceResolver referenceResolver)
        {
            CreateDeferredReference(
                () => originalObject.ParentServer,
                "ParentServer",
                "Direct",
                carbonObject,
                referenceResolver);
        }
        private static void ReadQueryHints(
            A.DataSource originalObject,
            GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "QueryHints",
                () => originalObject.QueryHints,
                filterProvider);
        }
        private static void ReadQueryImpersonationInfo(
            A.DataSource originalObject,
            GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            IFilterProvider filterProvider,
            IProgressReporter reporter,
            IReferenceResolver referenceResolver)
        {
            CreateObject(
                carbonObject,
                "QueryImpersonationInfo",
                () => originalObject.QueryImpersonationInfo,
                AmoImpersonationInfo.Read,
                filterProvider,
                reporter,
                referenceResolver);
        }
        private static void ReadSiteID(
            A.DataSource originalObject,
            GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "SiteID",
                () => originalObject.SiteID,
                filterProvider);
        }
        private static void ReadTimeout(
            A.DataSource originalObject,
            GarbeNix.CarbonFramework.ICarbonObject carbonObject,
            IFilterProvider filterProvider)
        {
            CreateProperty(
                carbonObject,
                "Timeout",
                () => originalObject.Timeout,
                filterProvider);
        }


        /// <summary>
        /// This reads the list of sub-objects from  DataSource and returns them as dynamic nodes.
        /// </summary> 
        /// <param name="originalObject">The source object from AMO</param>
        /// <param name="parent">the parent dynamic node</param>
        /// <param name="excludedTypeNames">a hash set of the type names to not read</param>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(
            A.DataSource originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames)
        {
            var nodes = new List<DynamicCarbonObjectNode>();
        
            Logger.Info(string.Format(CultureInfo.CurrentCulture,
                "Began reading dynamic children for object {0} : DataSource",
                parent.ObjectName));

            Extract(() => BrowseImpersonationInfo(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseQueryImpersonationInfo(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseDataSourcePermissions(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));
        
            Logger.Info(string.Format(CultureInfo.CurrentCulture,
                "Finished loading from dynamic object {0}",
                parent.ObjectName));
            
            return nodes;
        }

        private static void BrowseImpersonationInfo(
            A.DataSource originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(
                parent,
                nodes,
                "ImpersonationInfo",
                () => originalObject.ImpersonationInfo,
                excludedTypeNames,
                AmoImpersonationInfo.ReadDynamicNodes);
        }

        private static void BrowseQueryImpersonationInfo(
            A.DataSource originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(
                parent,
                nodes,
                "QueryImpersonationInfo",
                () => originalObject.QueryImpersonationInfo,
                excludedTypeNames,
                AmoImpersonationInfo.ReadDynamicNodes);
        }

        private static void BrowseDataSourcePermissions(
            A.DataSource originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(
                parent,
                nodes,
                "DataSourcePermissions",
                () => originalObject.DataSourcePermissions,
                excludedTypeNames,
                AmoDataSourcePermissionCollection.ReadDynamicNodes);
        }

        private static void BrowseAnnotations(
            A.DataSource originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(
                parent,
                nodes,
                "Annotations",
                () => originalObject.Annotations,
                excludedTypeNames,
                AmoAnnotationCollection.ReadDynamicNodes);
        }
    }
}
