using System;
using System.Globalization;
using System.Collections.Generic;
using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;

namespace GarbeNix.Common.Providers.Ssas2012.AmoExtract
{
    /// <summary>
    /// AmoServer
    /// </summary>
    [System.CodeDom.Compiler.GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoServer : AmoExtractBase
    {
        /// <summary>
        /// Reads the specified original object.
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="carbonObject">The carbon object.</param>
        /// <param name="filterProvider">The filter provider.</param>
		/// <param name="reporter">The progress reporter.</param>
		/// <param name="referenceResolver">The reference resolver.</param>
		/// <param name="itemIndex">The index of the current item relative to itemsCount.</param>
		/// <param name="itemsCount">The count of items for reporting progress.</param>
        public static ICarbonObject Read(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began Processing Object {0}.{1} : Server",
                carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName, ((ICarbonObjectNameTree)carbonObject).ObjectName));

            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadAssemblies(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCaptureLog(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCaptureXml(originalObject, carbonObject, filterProvider));
            Extract(() => ReadConnected(originalObject, carbonObject, filterProvider));
            Extract(() => ReadConnectionInfo(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadConnectionString(originalObject, carbonObject, filterProvider));
            Extract(() => ReadCreatedTimestamp(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDatabases(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadDefaultCompatibilityLevel(originalObject, carbonObject, filterProvider));
            Extract(() => ReadDescription(originalObject, carbonObject, filterProvider));
            Extract(() => ReadEdition(originalObject, carbonObject, filterProvider));
            Extract(() => ReadEditionID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadIsLoaded(originalObject, carbonObject, filterProvider));
            Extract(() => ReadLastSchemaUpdate(originalObject, carbonObject, filterProvider));
            Extract(() => ReadName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadProductLevel(originalObject, carbonObject, filterProvider));
            Extract(() => ReadProductName(originalObject, carbonObject, filterProvider));
            Extract(() => ReadRoles(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadServerLocation(originalObject, carbonObject, filterProvider));
            Extract(() => ReadServerMode(originalObject, carbonObject, filterProvider));
            Extract(() => ReadServerProperties(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadSessionTrace(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadSiteID(originalObject, carbonObject, filterProvider));
            Extract(() => ReadTraces(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadVersion(originalObject, carbonObject, filterProvider));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished Processing Object {0}", ((ICarbonObjectNameTree)carbonObject).ObjectName));

            return carbonObject;
        }
        
        private static void ReadAnnotations(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Annotations", () => originalObject.Annotations, AmoAnnotationCollection.Read, filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadAssemblies(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Assemblies", () => originalObject.Assemblies, AmoAssemblyCollection.Read, filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadCaptureLog(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "CaptureLog", () => originalObject.CaptureLog, AmoStringCollection.Read, filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadCaptureXml(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "CaptureXml", () => originalObject.CaptureXml, filterProvider);
        }
        
        private static void ReadConnected(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Connected", () => originalObject.Connected, filterProvider);
        }
        
        private static void ReadConnectionInfo(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "ConnectionInfo", () => originalObject.ConnectionInfo, AmoConnectionInfo.Read, filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadConnectionString(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ConnectionString", () => originalObject.ConnectionString, filterProvider);
        }
        
        private static void ReadCreatedTimestamp(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "CreatedTimestamp", () => originalObject.CreatedTimestamp, filterProvider);
        }
        
        private static void ReadDatabases(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Databases", () => originalObject.Databases, AmoDatabaseCollection.Read, filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadDefaultCompatibilityLevel(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "DefaultCompatibilityLevel", () => originalObject.DefaultCompatibilityLevel, filterProvider);
        }
        
        private static void ReadDescription(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Description", () => originalObject.Description, filterProvider);
        }
        
        private static void ReadEdition(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Edition", () => originalObject.Edition, filterProvider);
        }
        
        private static void ReadEditionID(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "EditionID", () => originalObject.EditionID, filterProvider);
        }
        
        private static void ReadID(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ID", () => originalObject.ID, filterProvider);
        }
        
        private static void ReadIsLoaded(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "IsLoaded", () => originalObject.IsLoaded, filterProvider);
        }
        
        private static void ReadLastSchemaUpdate(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "LastSchemaUpdate", () => originalObject.LastSchemaUpdate, filterProvider);
        }
        
        private static void ReadName(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Name", () => originalObject.Name, filterProvider);
        }
        
        private static void ReadProductLevel(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ProductLevel", () => originalObject.ProductLevel, filterProvider);
        }
        
        private static void ReadProductName(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ProductName", () => originalObject.ProductName, filterProvider);
        }
        
        private static void ReadRoles(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Roles", () => originalObject.Roles, AmoRoleCollection.Read, filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadServerLocation(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ServerLocation", () => originalObject.ServerLocation, filterProvider);
        }
        
        private static void ReadServerMode(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "ServerMode", () => originalObject.ServerMode, filterProvider);
        }
        
        private static void ReadServerProperties(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "ServerProperties", () => originalObject.ServerProperties, AmoServerPropertyCollection.Read, filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadSessionTrace(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "SessionTrace", () => originalObject.SessionTrace, AmoSessionTrace.Read, filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadSiteID(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "SiteID", () => originalObject.SiteID, filterProvider);
        }
        
        private static void ReadTraces(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            CreateObject(carbonObject, "Traces", () => originalObject.Traces, AmoTraceCollection.Read, filterProvider, reporter, referenceResolver);
        }
        
        private static void ReadVersion(Microsoft.AnalysisServices.Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            CreateProperty(carbonObject, "Version", () => originalObject.Version, filterProvider);
        }

        /// <summary>
        /// Reads the dynamic nodes.
        /// </summary>
        /// <param name="originalObject">The original object.</param>
        /// <param name="parent">The parent.</param>
        /// <param name="excludedTypeNames">The excluded type names.</param>
        /// <returns>A list of dynamic nodes.</returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Microsoft.AnalysisServices.Server originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            bool spawnThreads = true;

            List<DynamicCarbonObjectNode> nodes = new List<DynamicCarbonObjectNode>();
            
            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : Server", parent.ObjectName));
            
            if (!spawnThreads)
            {
                return nodes;
            }

            Extract(() => BrowseConnectionInfo(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseCaptureLog(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseSessionTrace(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseDatabases(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAssemblies(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseTraces(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseRoles(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseServerProperties(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));

            return nodes;
        }

        private static void BrowseConnectionInfo(Microsoft.AnalysisServices.Server originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "ConnectionInfo", () => originalObject.ConnectionInfo, excludedTypeNames, AmoConnectionInfo.ReadDynamicNodes);
        }
        
        private static void BrowseCaptureLog(Microsoft.AnalysisServices.Server originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "CaptureLog", () => originalObject.CaptureLog, excludedTypeNames, AmoStringCollection.ReadDynamicNodes);
        }
        
        private static void BrowseSessionTrace(Microsoft.AnalysisServices.Server originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "SessionTrace", () => originalObject.SessionTrace, excludedTypeNames, AmoSessionTrace.ReadDynamicNodes);
        }
        
        private static void BrowseDatabases(Microsoft.AnalysisServices.Server originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Databases", () => originalObject.Databases, excludedTypeNames, AmoDatabaseCollection.ReadDynamicNodes);
        }
        
        private static void BrowseAssemblies(Microsoft.AnalysisServices.Server originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Assemblies", () => originalObject.Assemblies, excludedTypeNames, AmoAssemblyCollection.ReadDynamicNodes);
        }
        
        private static void BrowseTraces(Microsoft.AnalysisServices.Server originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Traces", () => originalObject.Traces, excludedTypeNames, AmoTraceCollection.ReadDynamicNodes);
        }
        
        private static void BrowseRoles(Microsoft.AnalysisServices.Server originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Roles", () => originalObject.Roles, excludedTypeNames, AmoRoleCollection.ReadDynamicNodes);
        }
        
        private static void BrowseServerProperties(Microsoft.AnalysisServices.Server originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "ServerProperties", () => originalObject.ServerProperties, excludedTypeNames, AmoServerPropertyCollection.ReadDynamicNodes);
        }
        
        private static void BrowseAnnotations(Microsoft.AnalysisServices.Server originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames, IList<DynamicCarbonObjectNode> nodes)
        {
            AddDynamicNode(parent, nodes, "Annotations", () => originalObject.Annotations, excludedTypeNames, AmoAnnotationCollection.ReadDynamicNodes);
        }
    }
}
