using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml;
using GarbeNix.Common.Providers.Ssrs.Properties;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.UI.Activities;

namespace GarbeNix.Common.Providers.Ssrs
{
    /// <summary>
    /// This class handles reading information
    /// from both SSRS and RDL files.
    /// </summary>
    public class FileReader
    {
        /// <summary>
        /// This is a little bit of a tuple.
        /// Contains a path to the processor function
        /// and the data type name.
        /// </summary>
        private class ReportProcessorInfo
        {
            public ReportProcessorInfo(Action<ICarbonObject, string, IFilterProvider, string, ActivityMessageNode, IReferenceResolver> processor, string dataType)
            {
                Processor = processor;
                DataType = dataType;
            }

            /// <summary>Gets the processor.</summary>
            /// <value>
            /// The processor.
            /// </value>
            public Action<ICarbonObject, string, IFilterProvider, string, ActivityMessageNode, IReferenceResolver> Processor { get; private set; }

            /// <summary>Gets the data type.</summary>
            /// <value>
            /// The data type.
            /// </value>
            public string DataType { get; private set; }
        }

        /// <summary>The ssrs provider shell.</summary>
        private readonly Func<string> _pathToSsrsProviderShell;

        /// <summary>The known extensions.</summary>
        private readonly Dictionary<string, ReportProcessorInfo> _knownExtensions = new Dictionary<string, ReportProcessorInfo>();

        /// <summary>Initializes a new instance of the <see cref="FileReader"/> class.</summary>
        /// <param name="pathToSsrsProviderShell">The path to SSRS provider shell.</param>
        public FileReader(Func<string> pathToSsrsProviderShell)
        {
            // Keys are upper case because both lookups upper-case the extension with the invariant
            // culture first, so ".rdl" and ".Rdl" match too. Adding a key in any other case would
            // never be found.
            _knownExtensions.Add(".RDL", new ReportProcessorInfo(ProcessRdl, "Microsoft.ReportingServices.RdlObjectModel.Report"));
            _knownExtensions.Add(".RDS", new ReportProcessorInfo(ProcessDataSource, "Carbon.Virtual.Microsoft.ReportingServices.SharedDataSource"));
            _knownExtensions.Add(".RSD", new ReportProcessorInfo(ProcessXml, "Carbon.Virtual.Microsoft.ReportingServices.SharedDataSet"));
            _knownExtensions.Add(".RPTPROJ", new ReportProcessorInfo(ProcessReportProject, "Carbon.Virtual.Microsoft.ReportingServices.ReportProject"));
            // The path is fetched through the delegate at each report conversion, not read once
            // here, so it can change after construction.
            _pathToSsrsProviderShell = pathToSsrsProviderShell;
        }

        /// <summary>
        /// Processes the file location.
        /// </summary>
        /// <param name="carbonObject">The carbon object.</param>
        /// <param name="path">The path.</param>
        /// <param name="preFilterProvider">The pre filter provider.</param>
        /// <param name="message">The message.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes", Justification = "Exceptions from dependencies not declared.")]
        public void ProcessFileLocation(ICarbonObject carbonObject, string path, IFilterProvider preFilterProvider, ActivityMessageNode message, IReferenceResolver referenceResolver)
        {
            // The catch block below writes to message, so a null message is rejected before
            // anything else runs.
            if (message == null)
            {
                throw new ArgumentNullException("message");
            }

            // Any failure for this path is logged under message and swallowed, so one bad file in
            // a project or folder does not stop the rest. Failures while enumerating folders inside
            // ProcessDirectory end the whole folder walk at that point, though.
            try
            {
                // A path that is neither an existing file nor an existing folder is skipped
                // without any message. So is a file whose extension is not a key in
                // _knownExtensions.
                if (File.Exists(path))
                {
                    // should only need parent object, path, preFilterProvider and message for now
                    string extension = (Path.GetExtension(path) ?? string.Empty).ToUpperInvariant();
                    ReportProcessorInfo extensionData;

                    if (_knownExtensions.TryGetValue(extension, out extensionData))
                    {
                        extensionData.Processor(carbonObject, path, preFilterProvider, extensionData.DataType, message, referenceResolver);
                    }
                }
                else if (Directory.Exists(path))
                {
                    ProcessDirectory(carbonObject, path, preFilterProvider, message, referenceResolver);
                }
            }
            catch (Exception ex)
            {
                message.Add(string.Format(CultureInfo.CurrentCulture, Strings.FileReader_Error_processing_path__0_, path), GarbeNix.Common.Messages.StatusMessageType.Error);
                message.Add(ex);
            }
        }

        /// <summary>
        /// Processes the directory.
        /// </summary>
        /// <param name="carbonObject">The carbon object.</param>
        /// <param name="parentFolder">The parent folder.</param>
        /// <param name="preFilterProvider">The pre filter provider.</param>
        /// <param name="message">The message.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        private void ProcessDirectory(ICarbonObject carbonObject, string parentFolder, IFilterProvider preFilterProvider, ActivityMessageNode message, IReferenceResolver referenceResolver)
        {
            // The walk is breadth first with an explicit queue, so deep folder trees cannot
            // overflow the stack. Each entry pairs a folder with the tree node its own node is
            // added under.
            var q = new Queue<Tuple<DirectoryInfo, ICarbonObject>>();
            q.Enqueue(new Tuple<DirectoryInfo, ICarbonObject>(new DirectoryInfo(parentFolder), carbonObject));

            while (q.Count > 0)
            {
                Tuple<DirectoryInfo, ICarbonObject> d = q.Dequeue();
                // Every folder gets a node, even one with no known files, so empty folders still
                // appear in the tree.
                var directory = new CarbonObject(d.Item1.Name, typeof(Directory));
                d.Item2.Add(directory);

                foreach (DirectoryInfo subdir in d.Item1.EnumerateDirectories())
                {
                    q.Enqueue(new Tuple<DirectoryInfo, ICarbonObject>(subdir, directory));
                }

                foreach (FileInfo file in d.Item1.EnumerateFiles())
                {
                    string extension = file.Extension.ToUpperInvariant();

                    // Project files are skipped during a folder walk. A project lists its own
                    // items, so it would add each file a second time under the project node.
                    if (extension != ".RPTPROJ")
                    {
                        if (_knownExtensions.TryGetValue(extension, out _))
                        {
                            ProcessFileLocation(directory, file.FullName, preFilterProvider, message, referenceResolver);
                        }
                    }
                }
            }
        }

        #region Allows for Virtual Types

        /// <summary>
        /// Processes the XML.
        /// </summary>
        /// <param name="parent">The parent.</param>
        /// <param name="path">The path.</param>
        /// <param name="preFilterProvider">The pre filter provider.</param>
        /// <param name="message">The message.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        private static void ProcessXml(ICarbonObject parent, string path, IFilterProvider preFilterProvider, string dataTypeName, ActivityMessageNode message, IReferenceResolver referenceResolver)
        {
            // In skeleton browsing, shared data sets are left out of the tree completely.
            if (preFilterProvider is BrowseSkeletonFilterProvider)
            {
                return;
            }

            // The filter is consulted before the file is read, so an excluded data set never costs
            // a parse. The file name without extension serves as the object name.
            if (preFilterProvider != null && !preFilterProvider.ShouldIncludeObject(dataTypeName, Path.GetFileNameWithoutExtension(path), parent))
            {
                return;
            }

            message.Add(string.Format(CultureInfo.CurrentCulture, Strings.ProcessingFileMessage, path), GarbeNix.Common.Messages.StatusMessageType.Debug);
            System.Xml.Linq.XElement document;
            using (var reader = CreateSafeReader(path))
            {
                document = System.Xml.Linq.XElement.Load(reader);
            }

            var formattedName = Path.GetFileNameWithoutExtension(path);
            var carbonObject = new CarbonObject(formattedName, dataTypeName);
            parent.Add(carbonObject);
            // The whole XML tree is stored under the node, converted by XElementConverter.
            carbonObject.Add(XElementConverter.Convert(document));
            carbonObject.Properties.Set("Path", path);
            message.Add(string.Format(CultureInfo.CurrentCulture, Strings.CompletedFileMessage, path), GarbeNix.Common.Messages.StatusMessageType.Debug);
        }

        /// <summary>
        /// Unlike the other handlers, the file must be parsed before filtering, because the object
        /// name comes from inside the file rather than from the file name.
        /// </summary>
        private static void ProcessDataSource(ICarbonObject parent, string path, IFilterProvider preFilterProvider, string dataTypeName, ActivityMessageNode message, IReferenceResolver referenceResolver)
        {
            if (preFilterProvider is BrowseSkeletonFilterProvider)
            {
                return;
            }

            System.Xml.Linq.XElement document;
            using (var reader = CreateSafeReader(path))
            {
                document = System.Xml.Linq.XElement.Load(reader);
            }

            // See if Name is attribute of root xml node.  Support for RS2008
            string name = null;
            System.Xml.Linq.XAttribute rootNameAttribute = document.Attribute("Name");

            if (rootNameAttribute != null)
            {
                name = rootNameAttribute.Value;
            }

            // see if Name is element of root xml node.  Support for RS2005
            System.Xml.Linq.XElement rootNameElement = document.Element("Name");

            // When both forms are present, the Name element wins because it is checked last.
            if (rootNameElement != null)
            {
                name = rootNameElement.Value;
            }

            // need name
            if (string.IsNullOrWhiteSpace(name))
            {
                // A data source without a usable name throws. ProcessFileLocation catches this and
                // logs it as an error for this path.
                throw new ArgumentException(Strings.Data_Source_has_no_name_property, "path");
            }

            message.Add(string.Format(CultureInfo.CurrentCulture, Strings.ProcessingFileMessage, path), GarbeNix.Common.Messages.StatusMessageType.Debug);

            if (preFilterProvider != null && !preFilterProvider.ShouldIncludeObject(dataTypeName, name, parent))
            {
                return;
            }

            var resultElement = new CarbonObject(name, dataTypeName);
            resultElement.Properties.Set("Path", path);
            // First() throws when the file has no ConnectString or Extension element anywhere.
            // That error is also caught and logged by ProcessFileLocation.
            resultElement.Properties.Set("ConnectString", document.Descendants("ConnectString").First().Value);
            resultElement.Properties.Set("Extension", document.Descendants("Extension").First().Value);
            parent.Add(resultElement);
            message.Add(string.Format(CultureInfo.CurrentCulture, Strings.CompletedFileMessage, path), GarbeNix.Common.Messages.StatusMessageType.Debug);
        }

        /// <summary>
        /// Processes the report project.
        /// </summary>
        /// <param name="parent">The parent.</param>
        /// <param name="path">The path.</param>
        /// <param name="preFilterProvider">The pre filter provider.</param>
        /// <param name="message">The message.</param>
        /// <param name="referenceResolver">The reference resolver.</param>
        private void ProcessReportProject(ICarbonObject parent, string path, IFilterProvider preFilterProvider, string dataTypeName, ActivityMessageNode message, IReferenceResolver referenceResolver)
        {
            // Messages for every project item are nested under this node, so each item's progress
            // and errors are grouped under the project.
            ActivityMessageNode projectMessage = message.Add(string.Format(CultureInfo.CurrentCulture, Strings.ProcessingFileMessage, path), GarbeNix.Common.Messages.StatusMessageType.Info);

            if (preFilterProvider != null && !preFilterProvider.ShouldIncludeObject(dataTypeName, Path.GetFileNameWithoutExtension(path), parent))
            {
                return;
            }

            System.Xml.Linq.XDocument projectFile;
            using (var reader = CreateSafeReader(path))
            {
                projectFile = System.Xml.Linq.XDocument.Load(reader);
            }

            var carbonObject = new CarbonObject(Path.GetFileNameWithoutExtension(path), dataTypeName);
            var directory = Path.GetDirectoryName(path);

            carbonObject.Properties.Set("Path", path);

            parent.Add(carbonObject);

            // Each ProjectItem goes through ProcessFileLocation, so item errors are logged per
            // item. Paths are relative to the project's folder. An item without FullPath resolves
            // to that folder itself and is then walked as a directory.
            foreach (var item in projectFile.Descendants("ProjectItem"))
            {
                System.Xml.Linq.XElement element = item.Element("FullPath");
                var itemPath = element != null ? element.Value : string.Empty;
                string fullPath = Path.Combine(directory ?? string.Empty, itemPath);
                ProcessFileLocation(carbonObject, fullPath, preFilterProvider, projectMessage, referenceResolver);
            }

            message.Add(string.Format(CultureInfo.CurrentCulture, Strings.CompletedFileMessage, path), GarbeNix.Common.Messages.StatusMessageType.Info);
        }
        #endregion

        /// <summary>
        /// Processes the RDL.
        /// </summary>
        /// <param name="parent">The parent.</param>
        /// <param name="path">The path.</param>
        /// <param name="preFilterProvider">The pre filter provider.</param>
        /// <param name="dataTypeName">The data type.</param>
        /// <param name="message">The message.</param>
        /// <param name="referenceResolver"> The reference Resolver.</param>
        private void ProcessRdl(ICarbonObject parent, string path, IFilterProvider preFilterProvider, string dataTypeName, ActivityMessageNode message, IReferenceResolver referenceResolver)
        {
            message.Add(string.Format(CultureInfo.CurrentCulture, Strings.ProcessingFileMessage, path), GarbeNix.Common.Messages.StatusMessageType.Debug);
            var name = Path.GetFileNameWithoutExtension(path);
            // Skeleton browsing adds a bare Report node by file name without running the helper,
            // so the filter is not consulted here.
            if (preFilterProvider is BrowseSkeletonFilterProvider)
            {
                parent.Add(new CarbonObject(name, "Microsoft.ReportingServices.RdlObjectModel.Report"));
            }
            else
            {
                if (preFilterProvider != null && !preFilterProvider.ShouldIncludeObject(dataTypeName, name, parent))
                {
                    return;
                }
                
                // init native exe
                using (var p = new Process())
                {
                    // Arguments are the report path and the object name, each quoted. The helper
                    // is expected to print the path of an XML file it wrote.
                    p.StartInfo = new ProcessStartInfo
                    {
                        CreateNoWindow = true,
                        FileName = _pathToSsrsProviderShell(),
                        Arguments = string.Format(CultureInfo.CurrentCulture, "\"{0}\" \"{1}\"", path, name),
                        UseShellExecute = false,
                        RedirectStandardOutput = true
                    };

                    // start native exe
                    p.Start();

                    // get native exe output
                    var result = p.StandardOutput.ReadToEnd().Trim();

                    // wait for it to be done
                    p.WaitForExit();

                    // if it was successful read xml file output
                    if (File.Exists(result))
                    {
                        if (p.ExitCode == 0)
                        {
                            // The converted tree's first root becomes the report node. Path is set
                            // to the original report, not the temporary output.
                            var newReportCarbonObject = CarbonReader.ConvertTree(File.ReadAllBytes(result), false).First();
                            newReportCarbonObject.Properties.Set("Path", path);
                            parent.Add(newReportCarbonObject);
                        }

                        // clean up xml file output
                        File.Delete(result);
                    }
                }
            }

            message.Add(string.Format(CultureInfo.CurrentCulture, Strings.CompletedFileMessage, path), GarbeNix.Common.Messages.StatusMessageType.Debug);
        }

        /// <summary>
        /// Creates an XML reader for the file that does not resolve external resources.
        /// </summary>
        /// <param name="path">The path.</param>
        /// <returns>The XML reader.</returns>
        private static XmlReader CreateSafeReader(string path)
        {
            // With XmlResolver null, the DTD is parsed but no external entities or DTDs are
            // fetched. CloseInput makes disposing the reader also close the file stream.
            var settings = new XmlReaderSettings
            {
                DtdProcessing = DtdProcessing.Parse,
                XmlResolver = null,
                IgnoreWhitespace = true,
                CloseInput = true
            };

            return XmlReader.Create(File.OpenRead(path), settings);
        }
    }
}
