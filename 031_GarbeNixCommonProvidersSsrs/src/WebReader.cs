/*
 * Reads an SSRS report server location through its web service into a tree of CarbonObject nodes.
 * ProcessWebLocation walks the catalog breadth-first from a start path, using a queue of pairs
 * that each hold a catalog item and the parent node it belongs under. Each item is sent by its
 * item type to a converter method that builds the node, and folders and sites then queue their
 * children. Reports are converted by writing the downloaded RDL to a temporary file and running an
 * external shell program that writes a carbon XML file; the shared data source and data set paths
 * that reports refer to are gathered in two instance sets. After the main walk, referenced items
 * not already in the tree are fetched into an ExternalReferences node under mirrored folder nodes,
 * and the queue is drained once more.
 */
namespace GarbeNix.Common.Providers.Ssrs
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Text.RegularExpressions;
    using System.Xml.Linq;
    using CarbonFramework;
    using Messages;
    using Models;
    using GarbeNix.Common.Messages;
    using GarbeNix.Common.ResourceLocations;
    using GarbeNix.UI.Activities;
    using Properties;
    using ReportServer2010WebService;
    using WebObjectReaders;

    /// <summary>
    /// Provides methods to read a configuration into a given CarbonObject.
    /// This class uses the SSRS Web Interface.
    /// </summary>
    public class WebReader
    {
        /// <summary>
        /// Maps each item type to the method that converts it and the carbon data type name the new
        /// node is given. Only DataSet, DataSource, Folder, Report and Site are registered, so
        /// every other type is reported as unsupported by ConvertCatalogItemToCarbon.
        /// </summary>
        private readonly Dictionary<SsrsItemType, SsrsWebConverter> webConverters = new Dictionary<SsrsItemType, SsrsWebConverter>();
        /// <summary>
        /// Invoked each time a report is converted, to get the executable that turns an RDL file
        /// into carbon XML.
        /// </summary>
        private readonly Func<string> pathToSsrsProviderShell;
        /// <summary>
        /// Per instance and cleared at the start of each location walk: these sets collect shared item
        /// paths from the reports read during that walk, and are compared without regard to case.
        /// </summary>
        private HashSet<string> sharedDateSourcePathReferences = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        private HashSet<string> sharedDatesetPathReferences = new HashSet<string>(StringComparer.OrdinalIgnoreCase);

        /// <summary>
        /// Initializes a new instance of the <see cref="WebReader"/> class.
        /// </summary>
        /// <param name="pathToSsrsProviderShell"> Path used for generating a carbon obect. </param>
        public WebReader(Func<string> pathToSsrsProviderShell)
        {
            webConverters.Add(SsrsItemType.DataSet, new SsrsWebConverter(ProcessWebDataSet, @"Carbon.Virtual.Microsoft.ReportingServices.SharedDataSet"));
            webConverters.Add(SsrsItemType.DataSource, new SsrsWebConverter(ProcessWebDatasource, @"Carbon.Virtual.Microsoft.ReportingServices.SharedDataSource"));
            webConverters.Add(SsrsItemType.Folder, new SsrsWebConverter(ProcessWebFolder, @"Carbon.Virtual.Microsoft.ReportingServices.WebFolder"));
            webConverters.Add(SsrsItemType.Report, new SsrsWebConverter(ProcessWebReport, @"Microsoft.ReportingServices.RdlObjectModel.Report"));
            // Site reuses the folder converter and data type, so a site root and its subfolders
            // become the same kind of node.
            webConverters.Add(SsrsItemType.Site, new SsrsWebConverter(ProcessWebFolder, @"Carbon.Virtual.Microsoft.ReportingServices.WebFolder"));
            this.pathToSsrsProviderShell = pathToSsrsProviderShell;
        }

        /// <summary>
        /// Builds a report node in three steps: download the RDL, convert it through the external
        /// shell in ProcessRdl, then overlay what the server knows beyond the RDL, namely path,
        /// description, resolved shared data set paths, data source settings and parameter
        /// settings. Shared data set and shared data source paths met here are recorded for the
        /// external reference pass in ProcessWebLocation. Returns null when the filter excludes the
        /// report or conversion yields no node.
        /// </summary>
        private ICarbonObject ProcessWebReport(
            SsrsCatalogItem item,
            ICarbonObject parent,
            SsrsWebService2010 service,
            IFilterProvider preFilterProvider,
            string dataType,
            ActivityMessageNode messageNode)
        {
            // In skeleton browse mode the report becomes a bare named node, with no download, no
            // filter check and no properties.
            if (preFilterProvider is BrowseSkeletonFilterProvider)
            {
                return new CarbonObject(item.Name, dataType);
            }

            if (preFilterProvider != null
                && !preFilterProvider.ShouldIncludeObject(dataType, item.Name, parent))
            {
                return null;
            }

            ICarbonObject reportCarbon;

            // Starts empty so the catch block can test it; File.Exists returns false for an empty
            // string, so nothing is deleted if GetReport throws before a temporary file exists.
            string temporaryFile = string.Empty;
            try
            {
                var data = service.GetReport(item.Path);

                // GetTempFileName creates an empty file with a unique name, which is then filled
                // with the RDL bytes because the shell program takes a file path.
                temporaryFile = Path.GetTempFileName();

                File.WriteAllBytes(temporaryFile, data);

                // On success the temporary RDL copy is deleted here. The failure path also
                // removes it.
                reportCarbon = ProcessRdl(item.Path, item.Name, temporaryFile, messageNode);

                if (File.Exists(temporaryFile))
                {
                    File.Delete(temporaryFile);
                }
            }
            catch (Exception)
            {
                if (File.Exists(temporaryFile))
                {
                    File.Delete(temporaryFile);
                }

                // Rethrows with the original stack trace; ConvertCatalogItemToCarbon logs it as a
                // warning for this item and moves on.
                throw;
            }

            if (reportCarbon != null)
            {
                reportCarbon.Properties.Set(@"Path", item.Path);
                reportCarbon.Properties.Set(@"Description", item.Description);

                // The RDL holds only reference names; GetReferences supplies the server paths
                // those names point to.
                var references = service.GetReferences(item.Path);
                var dataSources = reportCarbon.GetObjectByPath(@"DataSources");

                // Only data sets flagged IsReference are matched. For example, a data set named
                // Sales takes the server reference also named Sales whose type converts to
                // DataSet, and that reference's path is written into its SharedDataSet child; data
                // sets without a match are left unchanged.
                foreach (var dataSet in
                    reportCarbon
                        .GetObjectByPath(@"DataSets")
                        .Where(ds => ds.Properties.GetBoolean(@"IsReference")))
                {
                    var reference = references.FirstOrDefault(
                        refItem => refItem.Name == dataSet.ObjectName 
                        && SsrsItemTypeConverter.Convert(refItem.ReferenceType) == SsrsItemType.DataSet);

                    if (reference == null)
                    {
                        continue;
                    }

                    var sharedDataSetRef = dataSet.GetObjectByPath(@"SharedDataSet");
                    if (sharedDataSetRef != null)
                    {
                        sharedDataSetRef.Properties.Set(@"SharedDataSetReference", reference.Reference);
                        // The path is read back from the node and added to the case-insensitive
                        // set, so a shared data set used by several reports is resolved only once.
                        sharedDatesetPathReferences.Add(sharedDataSetRef.Properties.Get(@"SharedDataSetReference", string.Empty));
                    }
                }

                // Server data sources are matched to RDL data sources by name. The IsReference and
                // DataSourceReference properties are read after ReportDataSourceModifier.Apply has
                // run, so the collected path is whatever the node holds at that point.
                foreach (var dataSource in service.GetItemDataSources(item.Path))
                {
                    var carbonDataSource = dataSources.FirstOrDefault(x => x.ObjectName == dataSource.Name);
                    if (carbonDataSource != null)
                    {
                        ReportDataSourceModifier.Apply(dataSource, carbonDataSource, preFilterProvider);
                    }

                    if (carbonDataSource != null && carbonDataSource.Properties.Get<bool>(@"IsReference", false))
                    {
                        sharedDateSourcePathReferences.Add(carbonDataSource.Properties.Get(@"DataSourceReference", string.Empty));
                    }
                }

                foreach (var parameter in service.GetItemParameters(item.Path))
                {
                    // Each server parameter is looked up under ReportParameters by its
                    // encapsulated name; server parameters with no matching node in the converted
                    // RDL are ignored.
                    var carbonParameter = reportCarbon.GetObjectByPath(
                        @"ReportParameters/" + ObjectPathResolver.GetEncapsulatedObjectName(parameter.Name));

                    if (carbonParameter != null)
                    {
                        ReportParameterModifier.Apply(parameter, carbonParameter, preFilterProvider);
                    }
                }
            }

            return reportCarbon;            
        }

        /// <summary>
        /// Makes a folder or site node holding only path and description; its children are queued
        /// afterwards by EnqueueChildren. It has no skeleton-mode branch, so in skeleton browsing
        /// folders still pass through ShouldIncludeObject.
        /// </summary>
        private static ICarbonObject ProcessWebFolder(
            SsrsCatalogItem folder,
            ICarbonObject parent,
            SsrsWebService2010 service,
            IFilterProvider preFilterProvider,
            string dataType,
            ActivityMessageNode messageNode)
        {
            if (preFilterProvider != null
                && !preFilterProvider.ShouldIncludeObject(dataType, folder.Name, parent))
            {
                return null;
            }

            var walkableWeb = new CarbonObject(folder.Name, dataType);
            walkableWeb.Properties.Set(@"Path", folder.Path);
            walkableWeb.Properties.Set(@"Description", folder.Description);
            return walkableWeb;
        }

        /// <summary>
        /// Creates a shared data source node from the catalog item plus the server's stored
        /// definition. In skeleton mode it returns null, so shared data sources never appear in
        /// skeleton trees.
        /// </summary>
        private static ICarbonObject ProcessWebDatasource(
            SsrsCatalogItem item,
            ICarbonObject parent,
            SsrsWebService2010 service,
            IFilterProvider preFilterProvider,
            string dataType,
            ActivityMessageNode messageNode)
        {
            if (preFilterProvider is BrowseSkeletonFilterProvider)
            {
                return null;
            }

            if (preFilterProvider != null 
                && !preFilterProvider.ShouldIncludeObject(dataType, item.Name, parent))
            {
                return null;
            }

            var dataSourceCarbon = new CarbonObject(item.Name, dataType);
            dataSourceCarbon.Properties.Set(@"Path", item.Path);
            dataSourceCarbon.Properties.Set(@"Description", item.Description);

            var serviceOutput = service.GetDataSource(item.Path);

            dataSourceCarbon.Properties.Set(@"ConnectString", serviceOutput.ConnectString);
            dataSourceCarbon.Properties.Set(@"Extension", serviceOutput.Extension);
            dataSourceCarbon.Properties.Set(@"UseOriginalConnectString", serviceOutput.UseOriginalConnectString);
            dataSourceCarbon.Properties.Set(@"OriginalConnectStringExpressionBased", serviceOutput.OriginalConnectStringExpressionBased);
            // The credential retrieval setting is stored as the text of its enum value, while the
            // other settings keep their own types.
            dataSourceCarbon.Properties.Set(@"CredentialRetrieval", serviceOutput.CredentialRetrieval.ToString());
            dataSourceCarbon.Properties.Set(@"Enabled", serviceOutput.Enabled);

            return dataSourceCarbon;
        }

        /// <summary>
        /// Shared data set definitions are plain XML and are converted in process by ProcessXml
        /// rather than through the external shell. The query's data source reference in that XML is
        /// then replaced by the server path of the reference named DataSetDataSource of DataSource
        /// type. Exceptions from the service or from parsing propagate to
        /// ConvertCatalogItemToCarbon.
        /// </summary>
        private static ICarbonObject ProcessWebDataSet(
            SsrsCatalogItem item,
            ICarbonObject parent,
            SsrsWebService2010 service,
            IFilterProvider preFilterProvider,
            string dataType,
            ActivityMessageNode message)
        {
            if (preFilterProvider is BrowseSkeletonFilterProvider)
            {
                return null;
            }

            if (preFilterProvider != null 
                && !preFilterProvider.ShouldIncludeObject(dataType, item.Name, parent))
            {
                return null;
            }

            var datasetCarbon = ProcessXml(service.GetDataSet(item.Path), item.Name, item.Path, dataType, message);

            var references = service.GetReferences(item.Path);
            // If the converted tree has no such node, or the server returns no reference list, the
            // data set is kept without this replacement.
            var reference = datasetCarbon.GetObjectByPath(@"SharedDataSet/*/Query/DataSourceReference");

            if (reference != null && references != null)
            {
                var dataSourceReference = references.FirstOrDefault(
                    refItem => refItem.Name == @"DataSetDataSource" 
                    && SsrsItemTypeConverter.Convert(refItem.ReferenceType) == SsrsItemType.DataSource);

                if (dataSourceReference != null)
                {
                    reference.Properties.Set(@"ElementValue", dataSourceReference.Reference);
                }        
            }

            datasetCarbon.Properties.Set(@"Path", item.Path);
            datasetCarbon.Properties.Set(@"Description", item.Description);

            return datasetCarbon;
        }

        /// <summary>
        /// Fills carbonObject with the tree found under reportLocation.Path, or leaves it unchanged
        /// when that path does not resolve. The first phase walks the location itself; the second
        /// reads shared items that reports refer to but that lie outside the walked tree. One web
        /// service instance serves both phases and is disposed at the end.
        /// </summary>
        [SuppressMessage(@"Microsoft.Design", @"CA1031:DoNotCatchGeneralExceptionTypes", Justification = @"Exceptions from dependencies not declared.")]
        internal void ProcessWebLocation(
            ICarbonObject carbonObject,
            WebLocation reportLocation,
            IFilterProvider preFilterProvider,
            ActivityMessageNode message)
        {
            var itemsToBeProcessed = new Queue<Tuple<SsrsCatalogItem, ICarbonObject>>();
            // Clearing here limits the sets to this call, so a WebReader reused for several
            // locations does not resolve references left over from an earlier walk.
            sharedDateSourcePathReferences.Clear();
            sharedDatesetPathReferences.Clear();

            // The credential probe uses its own short-lived service instance, and its answer
            // decides how the main instance is built.
            bool negotiateRequired = DetermineIfNegotiateRequired(reportLocation);

            using (SsrsWebService2010 webService = new SsrsWebService2010(reportLocation.WebService, negotiateRequired))
            {
                var catalogItem = webService.ProcessPath(reportLocation.Path);
                if (catalogItem == null)
                {
                    return;
                }

                // The start item is queued with the caller's node as parent, so it becomes a
                // direct child of carbonObject.
                itemsToBeProcessed.Enqueue(new Tuple<SsrsCatalogItem, ICarbonObject>(catalogItem, carbonObject));

                // The queue is first in, first out, so the catalog is read level by level. Items
                // that convert to null are neither attached nor expanded, so a filtered-out folder
                // hides its whole subtree.
                while (itemsToBeProcessed.Count > 0)
                {
                    ICarbonObject newCarbon;
                    var currentItem = ProcessCurrentItem(preFilterProvider, message, itemsToBeProcessed, webService, out newCarbon);

                    if (newCarbon != null)
                    {
                        EnqueueChildren(message, currentItem, itemsToBeProcessed, newCarbon);
                    }
                }

                // External reference adding
                CarbonObject externalReferenceCarbon = new CarbonObject(@"ExternalReferences", @"Carbon.Virtual.Microsoft.ReportingServices.ExternalReferences");
                // Added before any reference is checked, so after a resolved walk the node exists
                // even when it stays empty.
                carbonObject.Add(externalReferenceCarbon);

                // These sets hold only the references collected during this call, because they
                // are cleared when the call starts.
                foreach (var dataSourceReference in sharedDateSourcePathReferences)
                {
                    // Searches the whole tree for a shared data source node whose Path equals the
                    // reference. Double quotes in the path are doubled to stay inside the quoted
                    // literal, so a path like a"b is searched as a""b. Items already read in the
                    // first phase are not fetched again.
                    var outerPath = @"//[type()==""Carbon.Virtual.Microsoft.ReportingServices.SharedDataSource"" && @Path == ""{0}""]";

                    if (carbonObject.GetObjectByPath(
                        string.Format(CultureInfo.InvariantCulture, outerPath, dataSourceReference.Replace("\"", "\"\""))) == null)
                    {
                        // Folder nodes are created before the reference is resolved, so when
                        // ProcessPath returns null the empty folders stay in the tree.
                        var datasourceCarbonObject = GetOrCreatePathBasedOnReferencePath(externalReferenceCarbon, dataSourceReference);
                        var dataSourceCatalogItem = webService.ProcessPath(dataSourceReference);
                        if (dataSourceCatalogItem != null)
                        {
                            // Queued with the innermost folder node as parent, so
                            // /Shared/Sources/Main ends up as
                            // ExternalReferences/Shared/Sources/Main.
                            itemsToBeProcessed.Enqueue(new Tuple<SsrsCatalogItem, ICarbonObject>(dataSourceCatalogItem, datasourceCarbonObject));
                        }
                    }
                }

                foreach (var sharedDataSetReference in sharedDatesetPathReferences)
                {
                    var path = @"//[type()==""Carbon.Virtual.Microsoft.ReportingServices.SharedDataSet"" && @Path == ""{0}""]";

                    if (carbonObject.GetObjectByPath(
                        string.Format(CultureInfo.InvariantCulture, path, sharedDataSetReference.Replace("\"", "\"\""))) == null)
                    {
                        var sharedDataSetCarbonObject = GetOrCreatePathBasedOnReferencePath(externalReferenceCarbon, sharedDataSetReference);
                        var sharedDataSetCatalogItem = webService.ProcessPath(sharedDataSetReference);
                        if (sharedDataSetCatalogItem != null)
                        {
                            itemsToBeProcessed.Enqueue(new Tuple<SsrsCatalogItem, ICarbonObject>(sharedDataSetCatalogItem, sharedDataSetCarbonObject));
                        }
                    }
                }

                // This second pass drains only the external items queued above. References found
                // by reports met in this pass are added to the sets but are not resolved.
                while (itemsToBeProcessed.Count > 0)
                {
                    ICarbonObject newCarbon;
                    var currentItem = ProcessCurrentItem(preFilterProvider, message, itemsToBeProcessed, webService, out newCarbon);

                    if (newCarbon != null)
                    {
                        EnqueueChildren(message, currentItem, itemsToBeProcessed, newCarbon);
                    }
                }
            }
        }
                
        /// <summary>
        /// Splits the reference on '/' with empty segments dropped and walks every segment except
        /// the last, adding a WebFolder node wherever one is missing. For /Data/Shared/Sales the
        /// parts are Data, Shared and Sales; Data and Shared are walked and the Shared node is
        /// returned. A one-segment path such as /Sales, or an empty one, returns externalReferences
        /// itself, because Take with zero or a negative count yields nothing.
        /// </summary>
        internal static ICarbonObject GetOrCreatePathBasedOnReferencePath(CarbonObject externalReferences, string pathReference)
        {
            string[] pathParts = pathReference.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries);

            var current = (ICarbonObject)externalReferences;
            foreach (string pathPart in pathParts.Take(pathParts.Length - 1))
            {
                if (current.GetObjectByPath(ObjectPathResolver.GetEncapsulatedObjectName(pathPart)) == null)
                {
                    current.Add(new CarbonObject(pathPart, @"Carbon.Virtual.Microsoft.ReportingServices.WebFolder"));
                }

                // Looked up again after the add, so current is always the node actually held in
                // the tree.
                current = current.GetObjectByPath(ObjectPathResolver.GetEncapsulatedObjectName(pathPart));
            }

            return current;
        }

        /// <summary>
        /// Dequeues one pair, converts the item, and attaches the result to its parent when both
        /// are non-null. The catalog item is returned and the node passed out, so the caller can
        /// decide whether to queue children.
        /// </summary>
        private SsrsCatalogItem ProcessCurrentItem(
            IFilterProvider preFilterProvider,
            ActivityMessageNode message,
            Queue<Tuple<SsrsCatalogItem, ICarbonObject>> itemsToBeProcessed,
            SsrsWebService2010 service,
            out ICarbonObject newCarbon)
        {
            var tupleItem = itemsToBeProcessed.Dequeue();
            var currentItem = tupleItem.Item1;
            var reportParent = tupleItem.Item2;

            newCarbon = ConvertCatalogItemToCarbon(currentItem, reportParent, service, preFilterProvider, message);
            if (newCarbon != null && reportParent != null)
            {
                reportParent.Add(newCarbon);
            }

            return currentItem;
        }

        /// <summary>
        /// Probes the server with a default-built service instance; a needed credential change
        /// means the main service must be built with negotiate set.
        /// </summary>
        private static bool DetermineIfNegotiateRequired(WebLocation reportLocation)
        {
            bool negotiateRequired = false;
            using (SsrsWebService2010 webService = new SsrsWebService2010(reportLocation.WebService))
            {
                webService.TestCredentialType();

                if (webService.CredentialChangeNeeded)
                {
                    negotiateRequired = true;
                }
            }

            return negotiateRequired;
        }

        /// <summary>
        /// Folders and sites enumerate their catalog children and queue each one with the new node
        /// as parent. Children queued before an enumeration error stay queued. Listed leaf types
        /// have nothing to expand, and any item type not listed logs a ReportItemTypeNotRecognized
        /// warning.
        /// </summary>
        private static void EnqueueChildren(
            ActivityMessageNode message,
            SsrsCatalogItem currentItem,
            Queue<Tuple<SsrsCatalogItem, ICarbonObject>> itemsToBeProcessed,
            ICarbonObject newCarbon)
        {
            switch (currentItem.ItemType)
            {
                case SsrsItemType.Folder:
                case SsrsItemType.Site:
                    try
                    {
                        foreach (var ssrsCatalogItem in currentItem)
                        {
                            itemsToBeProcessed.Enqueue(new Tuple<SsrsCatalogItem, ICarbonObject>(ssrsCatalogItem, newCarbon));
                        }
                    }
                    catch (ArgumentOutOfRangeException ex)
                    {
                        // ArgumentOutOfRangeException and ArgumentNullException derive from
                        // ArgumentException, so they must come before it; each of the three logs
                        // the same warning followed by the exception.
                        message.Add(string.Format(CultureInfo.CurrentCulture, Strings.WebReader_Error_processing_children_for_path__0_, currentItem.Path), StatusMessageType.Warning);
                        message.Add(ex);
                    }
                    catch (ArgumentNullException ex)
                    {
                        message.Add(string.Format(CultureInfo.CurrentCulture, Strings.WebReader_Error_processing_children_for_path__0_, currentItem.Path), StatusMessageType.Warning);
                        message.Add(ex);
                    }
                    catch (ArgumentException ex)
                    {
                        message.Add(string.Format(CultureInfo.CurrentCulture, Strings.WebReader_Error_processing_children_for_path__0_, currentItem.Path), StatusMessageType.Warning);
                        message.Add(ex);
                    }

                    break;
                case SsrsItemType.Component:
                case SsrsItemType.DataSource:
                case SsrsItemType.Model:
                case SsrsItemType.LinkedReport:
                case SsrsItemType.Report:
                case SsrsItemType.Resource:
                case SsrsItemType.DataSet:
                case SsrsItemType.Unknown:
                    break;

                default:
                    message.Add(
                        string.Format(
                            CultureInfo.CurrentCulture,
                            Strings.ReportItemTypeNotRecognized,
                            currentItem.ItemType),
                        StatusMessageType.Warning);

                    break;
            }
        }

        /// <summary>
        /// Looks up the converter for the item type and calls it with that converter's data type
        /// name. Any exception is logged as a warning with the item path, followed by the
        /// exception, and null is returned, so the walk continues while this item and its children
        /// are skipped. Unregistered types, such as LinkedReport or Model, get an unsupported-type
        /// warning and also yield null.
        /// </summary>
        [SuppressMessage(@"Microsoft.Design", @"CA1031:DoNotCatchGeneralExceptionTypes", Justification = @"Exceptions from dependencies not declared.")]
        private ICarbonObject ConvertCatalogItemToCarbon(
            SsrsCatalogItem catalogItem,
            ICarbonObject parent,
            SsrsWebService2010 webService,
            IFilterProvider preFilterProvider,
            ActivityMessageNode messageNode)
        {
            SsrsWebConverter converter;
            ICarbonObject newCarbon;

            if (webConverters.TryGetValue(catalogItem.ItemType, out converter))
            {
                try
                {
                    newCarbon = converter.Processor(catalogItem, parent, webService, preFilterProvider, converter.DataType, messageNode);
                }
                catch (Exception ex)
                {
                    messageNode.Add(string.Format(CultureInfo.CurrentCulture, Strings.WebReader_ProcessWebLocation_Error_processing_item__0_, catalogItem.Path), StatusMessageType.Warning);
                    messageNode.Add(ex);
                    newCarbon = null;
                }
            }
            else
            {
                messageNode.Add(
                    string.Format(
                        CultureInfo.CurrentCulture,
                        Strings.WebReader_SSRS_Item_Type__0__for_item__1__is_not_supported_,
                        catalogItem.ItemType,
                        catalogItem.Path),
                    StatusMessageType.Warning);

                return null;
            }

            return newCarbon;
        }

        /// <summary>
        /// Parses the bytes as one XML element and returns a new node named after the item with the
        /// given data type, whose only child is the XElementConverter result. A parse error
        /// propagates before the completion message is written.
        /// </summary>
        private static ICarbonObject ProcessXml(byte[] data, string name, string path, string dataTypeName, ActivityMessageNode message)
        {
            message.Add(
                string.Format(
                    CultureInfo.CurrentCulture,
                    Strings.ProcessingFileMessage,
                    path),
                StatusMessageType.Debug);

            using (var stream = new MemoryStream(data))
            {
                var xml = XElement.Load(stream);
                ICarbonObject child = new CarbonObject(name, dataTypeName);

                child.Add(XElementConverter.Convert(xml));

                message.Add(
                    string.Format(
                        CultureInfo.CurrentCulture,
                        Strings.CompletedFileMessage,
                        path),
                    StatusMessageType.Debug);

                return child;
            }
        }

        /// <summary>
        /// Runs the shell with the temporary RDL path and the report name as two quoted arguments,
        /// and reads its whole standard output as the path of the carbon XML it wrote. Output is
        /// read before WaitForExit so the child cannot block on a full output pipe. Returns null
        /// when that XML file does not exist.
        /// </summary>
        private ICarbonObject ProcessRdl(string originalPath, string name, string path, ActivityMessageNode message)
        {
            message.Add(
                string.Format(
                    CultureInfo.CurrentCulture,
                    Strings.ProcessingFileMessage,
                    originalPath),
                StatusMessageType.Debug);

            ICarbonObject newCarbon = null;
            using (var process = new Process { StartInfo = { CreateNoWindow = true,
                FileName = pathToSsrsProviderShell(),
                Arguments = 
                    string.Format(CultureInfo.CurrentCulture, "\"{0}\" \"{1}\"", EscapeArgument(path), EscapeArgument(name)), 
                UseShellExecute = false,
                RedirectStandardOutput = true } })
            {
                process.Start();

                string carbonXmlPath = process.StandardOutput.ReadToEnd().Trim();

                process.WaitForExit();

                var xmlFileExists = File.Exists(carbonXmlPath);

                // A nonzero exit code only adds a warning: if the XML file exists it is still
                // read, and the first tree it holds is taken as the report node.
                if (process.ExitCode != 0 || !xmlFileExists)
                {
                    message.Add(
                        string.Format(
                            CultureInfo.CurrentCulture,
                            Strings.ErrorProcessingRdlFile,
                            originalPath,
                            carbonXmlPath),
                        StatusMessageType.Warning);
                }

                if (xmlFileExists)
                {
                    newCarbon = CarbonReader.ConvertTree(File.ReadAllBytes(carbonXmlPath), false).First();
                    // Only the generated XML is deleted here; ProcessWebReport removes the
                    // temporary RDL file.
                    File.Delete(carbonXmlPath);
                }
            }

            message.Add(
                string.Format(
                    CultureInfo.CurrentCulture,
                    Strings.CompletedFileMessage,
                    originalPath),
                StatusMessageType.Debug);

            return newCarbon;
        }

        /// <summary>
        /// Quotes an argument for the standard Windows command-line parser, with null treated as
        /// empty. Each double quote becomes \" and the backslashes before it are doubled, so a"b
        /// becomes a\"b. Trailing backslashes are doubled so they do not escape the closing quote
        /// that ProcessRdl adds, so C:\dir\ becomes C:\dir\\.
        /// </summary>
        private static string EscapeArgument(string value)
        {
            var escaped = Regex.Replace(value ?? string.Empty, @"(\\*)""", @"$1$1\""");
            return Regex.Replace(escaped, @"(\\+)$", @"$1$1");
        }

        /// <summary>
        /// Pairs a converter method with the carbon data type name; ConvertCatalogItemToCarbon
        /// passes DataType back into Processor as its fifth argument.
        /// </summary>
        private class SsrsWebConverter
        {
            public SsrsWebConverter(Func<SsrsCatalogItem, ICarbonObject, SsrsWebService2010, IFilterProvider, string, ActivityMessageNode, ICarbonObject> processor, [Localizable(false)] string dataType)
            {
                this.Processor = processor;
                this.DataType = dataType;
            }

            public Func<SsrsCatalogItem, ICarbonObject, SsrsWebService2010, IFilterProvider, string, ActivityMessageNode, ICarbonObject> Processor { get; private set; }

            public string DataType { get; private set; }
        }
    }
}
