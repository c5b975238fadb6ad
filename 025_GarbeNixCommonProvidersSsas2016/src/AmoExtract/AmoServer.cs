using System;
using System.CodeDom.Compiler;
using Microsoft.AnalysisServices;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using System.Collections.Generic;
using System.Data.Common;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;

namespace GarbeNix.Common.Providers.Ssas2016.AmoExtract
{
    #region AmoServer
    
    [GeneratedCode("GarbeNix.CodeGen", "1.0.0.0")]
    public class AmoServer : AmoExtractBase
    {
        /// <summary>
        ///     Tries to remove the password from the connection string.
        /// </summary>
        /// <param name="connectionString">The connection string.</param>
        /// <param name="passwordKey">The key where the password can be found.</param>
        /// <returns>The cleaned connection string, if it has password info.</returns>
        private static string CleanConnectionString(string connectionString, string passwordKey)
        {
            var dbCnnStrBuilder = new DbConnectionStringBuilder();
            dbCnnStrBuilder.ConnectionString = connectionString;
            dbCnnStrBuilder[passwordKey] = "****";
            return dbCnnStrBuilder.ConnectionString;
        }

        /// <summary>
        ///     Dummy method because we don't want to read these directly but we want to modify them before extracting.
        /// </summary>
        /// <param name="connectionString">Connection string.</param>
        /// <param name="carbonObject">Instance of a CarbonFramework object.</param>
        /// <param name="filterProvider">Instance of a class that implements IFilterProvider.</param>
        private static void ReadConnectionString(string connectionString, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(
                carbonObject,
                "ConnectionString",
                () => connectionString,
                filterProvider);
        }

        /// <summary>
        ///     Method to postprocess the original object.
        /// </summary>
        /// <param name="originalObject">Instance of the SSAS object being read.</param>
        /// <param name="carbonObject">Instance of a CarbonFramework object.</param>
        /// <param name="filterProvider">Instance of a class that implements IFilterProvider.</param>
        /// <param name="reporter">Capabilities to report progress of the extraction.</param>
        /// <param name="referenceResolver">Capabilities to load reference instances from URNs.</param>
        /// <param name="itemIndex">Position of the current item.</param>
        /// <param name="itemsCount">Number total of items to extract.</param>
        private static void PostProcessCarbonObject(ref Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, ref IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            // Remove password, if it exists.
            var connectionString = originalObject.ConnectionString;
            if (Regex.IsMatch(connectionString, @"password\s*=", RegexOptions.IgnoreCase))
                connectionString = CleanConnectionString(connectionString, "password");
            else if (Regex.IsMatch(connectionString, @"pwd\s*=", RegexOptions.IgnoreCase))
                connectionString = CleanConnectionString(connectionString, "pwd");

            Extract(() => ReadConnectionString(connectionString, carbonObject, filterProvider));
        }

        /// <summary>
        ///     Reads the specified SSAS Object instance
        /// </summary>
        /// <param name="originalObject">SSAS object instance</param>
        /// <param name="carbonObject">CarbonFramework object instance</param>
        /// <param name="filterProvider">Provider that controls inclusion/exclusion of an object per property</param>
        /// <param name="reporter">Provider to report progress and errors</param>
        /// <param name="referenceResolver">Provider to allow the resolution of the children nodes</param>
        /// <param name="itemIndex">Current item index (for progress reports)</param>
        /// <param name="itemsCount">Total number of items (for progress reports)</param>
        /// <returns>Returns the argument carbonObject</returns>
        /// <exception cref="System.ArgumentNullException">
        /// If carbonObject = null
        /// </exception>
        public static ICarbonObject Read(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver, int itemIndex, int itemsCount)
        {
            if (carbonObject == null)
                throw new ArgumentNullException("carbonObject");

            ProviderExtractBase.Logger.Info(string.Format(
                CultureInfo.CurrentCulture,
                "Began Processing Object {0}.{1} : {2}",
                carbonObject.Parent == null ? string.Empty : ((ICarbonObjectNameTree)carbonObject.Parent).ObjectName,
                ((ICarbonObjectNameTree)carbonObject).ObjectName,
                "Server"));

            Extract(() => ReadAnnotations(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadAssemblies(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCaptureLog(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
            Extract(() => ReadCaptureXml(originalObject, carbonObject, filterProvider));
            Extract(() => ReadConnected(originalObject, carbonObject, filterProvider));
            Extract(() => ReadConnectionInfo(originalObject, carbonObject, filterProvider, reporter, referenceResolver));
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

            PostProcessCarbonObject(ref originalObject, carbonObject, filterProvider, ref reporter, referenceResolver, itemIndex, itemsCount);

            ProviderExtractBase.Logger.Info(string.Format(
                CultureInfo.CurrentCulture,
                "Finished Processing Object {0}",
                ((ICarbonObjectNameTree)carbonObject).ObjectName));

            return carbonObject;
        }

        /// <summary>
        ///     Generated read method for Annotations
        /// </summary>
        private static void ReadAnnotations(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<AnnotationCollection>(
                carbonObject,
                "Annotations",
                () => originalObject.Annotations,
                AmoAnnotationCollection.Read,
                filterProvider,
                reporter,
                referenceResolver);

        }

        /// <summary>
        ///     Generated read method for Assemblies
        /// </summary>
        private static void ReadAssemblies(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<AssemblyCollection>(
                carbonObject,
                "Assemblies",
                () => originalObject.Assemblies,
                AmoAssemblyCollection.Read,
                filterProvider,
                reporter,
                referenceResolver);

        }

        /// <summary>
        ///     Generated read method for CaptureLog
        /// </summary>
        private static void ReadCaptureLog(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<System.Collections.Specialized.StringCollection>(
                carbonObject,
                "CaptureLog",
                () => originalObject.CaptureLog,
                AmoStringCollection.Read,
                filterProvider,
                reporter,
                referenceResolver);

        }

        /// <summary>
        ///     Generated read method for CaptureXml
        /// </summary>
        private static void ReadCaptureXml(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<bool>(
                carbonObject,
                "CaptureXml",
                () => originalObject.CaptureXml,
                filterProvider);

        }

        /// <summary>
        ///     Generated read method for Connected
        /// </summary>
        private static void ReadConnected(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<bool>(
                carbonObject,
                "Connected",
                () => originalObject.Connected,
                filterProvider);

        }

        /// <summary>
        ///     Generated read method for ConnectionInfo
        /// </summary>
        private static void ReadConnectionInfo(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<ConnectionInfo>(
                carbonObject,
                "ConnectionInfo",
                () => originalObject.ConnectionInfo,
                AmoConnectionInfo.Read,
                filterProvider,
                reporter,
                referenceResolver);

        }

        /// <summary>
        ///     Generated read method for CreatedTimestamp
        /// </summary>
        private static void ReadCreatedTimestamp(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.DateTime>(
                carbonObject,
                "CreatedTimestamp",
                () => originalObject.CreatedTimestamp,
                filterProvider);

        }

        /// <summary>
        ///     Generated read method for Databases
        /// </summary>
        private static void ReadDatabases(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<DatabaseCollection>(
                carbonObject,
                "Databases",
                () => originalObject.Databases,
                AmoDatabaseCollection.Read,
                filterProvider,
                reporter,
                referenceResolver);

        }

        /// <summary>
        ///     Generated read method for DefaultCompatibilityLevel
        /// </summary>
        private static void ReadDefaultCompatibilityLevel(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<int>(
                carbonObject,
                "DefaultCompatibilityLevel",
                () => originalObject.DefaultCompatibilityLevel,
                filterProvider);

        }

        /// <summary>
        ///     Generated read method for Description
        /// </summary>
        private static void ReadDescription(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(
                carbonObject,
                "Description",
                () => originalObject.Description,
                filterProvider);

        }

        /// <summary>
        ///     Generated read method for Edition
        /// </summary>
        private static void ReadEdition(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<ServerEdition>(
                carbonObject,
                "Edition",
                () => originalObject.Edition,
                filterProvider);

        }

        /// <summary>
        ///     Generated read method for EditionID
        /// </summary>
        private static void ReadEditionID(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.Int64>(
                carbonObject,
                "EditionID",
                () => originalObject.EditionID,
                filterProvider);

        }

        /// <summary>
        ///     Generated read method for ID
        /// </summary>
        private static void ReadID(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(
                carbonObject,
                "ID",
                () => originalObject.ID,
                filterProvider);

        }

        /// <summary>
        ///     Generated read method for IsLoaded
        /// </summary>
        private static void ReadIsLoaded(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<bool>(
                carbonObject,
                "IsLoaded",
                () => originalObject.IsLoaded,
                filterProvider);

        }

        /// <summary>
        ///     Generated read method for LastSchemaUpdate
        /// </summary>
        private static void ReadLastSchemaUpdate(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<System.DateTime>(
                carbonObject,
                "LastSchemaUpdate",
                () => originalObject.LastSchemaUpdate,
                filterProvider);

        }

        /// <summary>
        ///     Generated read method for Name
        /// </summary>
        private static void ReadName(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(
                carbonObject,
                "Name",
                () => originalObject.Name,
                filterProvider);

        }

        /// <summary>
        ///     Generated read method for ProductLevel
        /// </summary>
        private static void ReadProductLevel(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(
                carbonObject,
                "ProductLevel",
                () => originalObject.ProductLevel,
                filterProvider);

        }

        /// <summary>
        ///     Generated read method for ProductName
        /// </summary>
        private static void ReadProductName(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(
                carbonObject,
                "ProductName",
                () => originalObject.ProductName,
                filterProvider);

        }

        /// <summary>
        ///     Generated read method for Roles
        /// </summary>
        private static void ReadRoles(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<RoleCollection>(
                carbonObject,
                "Roles",
                () => originalObject.Roles,
                AmoRoleCollection.Read,
                filterProvider,
                reporter,
                referenceResolver);

        }

        /// <summary>
        ///     Generated read method for ServerLocation
        /// </summary>
        private static void ReadServerLocation(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<ServerLocation>(
                carbonObject,
                "ServerLocation",
                () => originalObject.ServerLocation,
                filterProvider);

        }

        /// <summary>
        ///     Generated read method for ServerMode
        /// </summary>
        private static void ReadServerMode(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<ServerMode>(
                carbonObject,
                "ServerMode",
                () => originalObject.ServerMode,
                filterProvider);

        }

        /// <summary>
        ///     Generated read method for ServerProperties
        /// </summary>
        private static void ReadServerProperties(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<ServerPropertyCollection>(
                carbonObject,
                "ServerProperties",
                () => originalObject.ServerProperties,
                AmoServerPropertyCollection.Read,
                filterProvider,
                reporter,
                referenceResolver);

        }

        /// <summary>
        ///     Generated read method for SessionTrace
        /// </summary>
        private static void ReadSessionTrace(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<SessionTrace>(
                carbonObject,
                "SessionTrace",
                () => originalObject.SessionTrace,
                AmoSessionTrace.Read,
                filterProvider,
                reporter,
                referenceResolver);

        }

        /// <summary>
        ///     Generated read method for SiteID
        /// </summary>
        private static void ReadSiteID(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(
                carbonObject,
                "SiteID",
                () => originalObject.SiteID,
                filterProvider);

        }

        /// <summary>
        ///     Generated read method for Traces
        /// </summary>
        private static void ReadTraces(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider, IProgressReporter reporter, IReferenceResolver referenceResolver)
        {
            ProviderExtractBase.CreateObject<TraceCollection>(
                carbonObject,
                "Traces",
                () => originalObject.Traces,
                AmoTraceCollection.Read,
                filterProvider,
                reporter,
                referenceResolver);

        }

        /// <summary>
        ///     Generated read method for Version
        /// </summary>
        private static void ReadVersion(Server originalObject, ICarbonObject carbonObject, IFilterProvider filterProvider)
        {
            ProviderExtractBase.CreateProperty<string>(
                carbonObject,
                "Version",
                () => originalObject.Version,
                filterProvider);

        }

        /// <summary>
        /// Reads the dynamic children of the object instance.
        /// </summary>
        /// <param name="originalObject">The instance of the object.</param>
        /// <param name="parent">The parent for the new node.</param>
        /// <param name="excludedTypeNames">Hash of excluded types.</param>
        /// <returns>Returns the list of dynamic children.</returns>
        public static IEnumerable<DynamicCarbonObjectNode> ReadDynamicNodes(Server originalObject, DynamicCarbonObjectNode parent, ISet<string> excludedTypeNames)
        {
            var nodes = new List<DynamicCarbonObjectNode>();
            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Began reading dynamic children for object {0} : Server", parent.ObjectName));

            Extract(() => BrowseDatabases(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAssemblies(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseTraces(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseRoles(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseSessionTrace(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseConnectionInfo(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseCaptureLog(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseServerProperties(originalObject, parent, excludedTypeNames, nodes));
            Extract(() => BrowseAnnotations(originalObject, parent, excludedTypeNames, nodes));

            ProviderExtractBase.Logger.Info(string.Format(CultureInfo.CurrentCulture, "Finished loading from dynamic object {0}", parent.ObjectName));
            return nodes;
        }

        /// <summary>
        ///     Browses the dynamic node Databases
        /// </summary>
        private static void BrowseDatabases(
            Server originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes )
        {
            ProviderExtractBase.AddDynamicNode<DatabaseCollection>(
                parent,
                nodes,
                "Databases",
                () => originalObject.Databases,
                excludedTypeNames,
                AmoDatabaseCollection.ReadDynamicNodes);
        }

        /// <summary>
        ///     Browses the dynamic node Assemblies
        /// </summary>
        private static void BrowseAssemblies(
            Server originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes )
        {
            ProviderExtractBase.AddDynamicNode<AssemblyCollection>(
                parent,
                nodes,
                "Assemblies",
                () => originalObject.Assemblies,
                excludedTypeNames,
                AmoAssemblyCollection.ReadDynamicNodes);
        }

        /// <summary>
        ///     Browses the dynamic node Traces
        /// </summary>
        private static void BrowseTraces(
            Server originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes )
        {
            ProviderExtractBase.AddDynamicNode<TraceCollection>(
                parent,
                nodes,
                "Traces",
                () => originalObject.Traces,
                excludedTypeNames,
                AmoTraceCollection.ReadDynamicNodes);
        }

        /// <summary>
        ///     Browses the dynamic node Roles
        /// </summary>
        private static void BrowseRoles(
            Server originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes )
        {
            ProviderExtractBase.AddDynamicNode<RoleCollection>(
                parent,
                nodes,
                "Roles",
                () => originalObject.Roles,
                excludedTypeNames,
                AmoRoleCollection.ReadDynamicNodes);
        }

        /// <summary>
        ///     Browses the dynamic node SessionTrace
        /// </summary>
        private static void BrowseSessionTrace(
            Server originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes )
        {
            ProviderExtractBase.AddDynamicNode<SessionTrace>(
                parent,
                nodes,
                "SessionTrace",
                () => originalObject.SessionTrace,
                excludedTypeNames,
                AmoSessionTrace.ReadDynamicNodes);
        }

        /// <summary>
        ///     Browses the dynamic node ConnectionInfo
        /// </summary>
        private static void BrowseConnectionInfo(
            Server originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes )
        {
            ProviderExtractBase.AddDynamicNode<ConnectionInfo>(
                parent,
                nodes,
                "ConnectionInfo",
                () => originalObject.ConnectionInfo,
                excludedTypeNames,
                AmoConnectionInfo.ReadDynamicNodes);
        }

        /// <summary>
        ///     Browses the dynamic node CaptureLog
        /// </summary>
        private static void BrowseCaptureLog(
            Server originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes )
        {
            ProviderExtractBase.AddDynamicNode<System.Collections.Specialized.StringCollection>(
                parent,
                nodes,
                "CaptureLog",
                () => originalObject.CaptureLog,
                excludedTypeNames,
                AmoStringCollection.ReadDynamicNodes);
        }

        /// <summary>
        ///     Browses the dynamic node ServerProperties
        /// </summary>
        private static void BrowseServerProperties(
            Server originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes )
        {
            ProviderExtractBase.AddDynamicNode<ServerPropertyCollection>(
                parent,
                nodes,
                "ServerProperties",
                () => originalObject.ServerProperties,
                excludedTypeNames,
                AmoServerPropertyCollection.ReadDynamicNodes);
        }

        /// <summary>
        ///     Browses the dynamic node Annotations
        /// </summary>
        private static void BrowseAnnotations(
            Server originalObject,
            DynamicCarbonObjectNode parent,
            ISet<string> excludedTypeNames,
            IList<DynamicCarbonObjectNode> nodes )
        {
            ProviderExtractBase.AddDynamicNode<AnnotationCollection>(
                parent,
                nodes,
                "Annotations",
                () => originalObject.Annotations,
                excludedTypeNames,
                AmoAnnotationCollection.ReadDynamicNodes);
        }
    }
    #endregion
}
