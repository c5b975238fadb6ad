/*
 * Loads, runs and inspects SSIS 2016 packages through one SSIS 2017 source provider held for the
 * object's lifetime. Load wraps a package and its project in a PackageHolder; Execute,
 * ExecuteTask, SetProperty and GetProperty unwrap that holder and act only when it holds a Dts
 * Runtime Package. ReadMetadata, ReadCarbonTree and ReadConnectionStrings instead load the file
 * again through ReadPackage, which turns it into an object tree after registering a list of type
 * filters. Provider entries used to name each connection's provider are loaded on first use and
 * then kept.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.SqlServer.Dts.Runtime;
using GarbeNix.CarbonFramework;
using GarbeNix.Common.Enums;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Providers.Ssis.Helpers;
using GarbeNix.Common.Providers.Ssis2017;
using GarbeNix.Common.Sql.Interface;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.AssetGatherers;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Ssis;

namespace GarbeNix.LegiTest.Ssis2016
{
    [System.ComponentModel.Composition.Export(typeof(ISsisActionProvider))]
    public class SsisActionProvider : ISsisActionProvider
    {
        /// <summary>
        /// Used when a connection manager has no creation name or no provider entry's name contains
        /// it.
        /// </summary>
        const string DefaultProviderInvariantName = "System.Data.OleDb";

        #region Constants

        /// <summary>
        /// Path query given to ObjectPathResolver to find the package's connection manager objects.
        /// </summary>
        private const string ConnectionmanagerObjectPath = @".//[type() == ""Microsoft.SqlServer.Dts.Runtime.ConnectionManager""]";
        private const string ConnectionStringPropertyName = "ConnectionString";
        private const string CreationNamePropertyName = "CreationName";

        #endregion

        #region Fields

        /// <summary>
        /// Type names registered with AddObjectFilter(name, false) on a fresh filter provider
        /// before every ReadPackage call; they cover configurations, logging, annotations,
        /// expressions, diagrams, XML elements and parameters.
        /// </summary>
        private readonly string[] _filteredTypes =
        {
            "Microsoft.SqlServer.Dts.Runtime.Configurations",
            "Microsoft.SqlServer.Dts.Runtime.DiagramAnnotationCollection",
            "Microsoft.SqlServer.Dts.Runtime.EventInfos",

            "Microsoft.SqlServer.Dts.Runtime.ExtendedProperties",
            "Microsoft.SqlServer.Dts.Runtime.LogEntryInfos",
            "Microsoft.SqlServer.Dts.Runtime.LoggingOptions",

            "Microsoft.SqlServer.Dts.Runtime.LogProviders",
            "Microsoft.SqlServer.Dts.Runtime.PackageUpgradeOptions",
            "Microsoft.SqlServer.Dts.Runtime.PrecedenceConstraints",

            "Microsoft.SqlServer.Dts.Pipeline.Wrapper.MainPipe",

            "SSIS2005Provider.Expressions",
            "SSIS2008Provider.Expressions",
            "GarbeNix.Common.Providers.Ssis2012.Expressions",
            "GarbeNix.Common.Providers.Ssis2014.Expressions",
            "GarbeNix.Common.Providers.Ssis2016.Expressions",
            "GarbeNix.Common.Providers.Ssis2017.Expressions",

            "Carbon.Virtual.Ssis.Diagram",
            "System.Xml.Linq.XElement",

            "Microsoft.SqlServer.Dts.Runtime.Parameter",
            "Microsoft.SqlServer.Dts.Runtime.Parameters",
            "Microsoft.SqlServer.Dts.Runtime.PackageParameter",
            "Microsoft.SqlServer.Dts.Runtime.PackageParameters",
            "Microsoft.SqlServer.Dts.Runtime.ProjectParameter",
            "Microsoft.SqlServer.Dts.Runtime.ProjectParameters"
        };
/// <summary>
/// Every load, run and property access in this class goes through this one provider instance, also
/// exposed by SourceProvider.
/// </summary>
private readonly ISsisSourceProvider _sourceProvider = new SsisSourceProvider(new PackageHelper());

        /// <summary>
        /// Null until the first GetProviderInvariantName call fills it; later calls reuse the same
        /// array.
        /// </summary>
        private ProviderEntry[] _providerEntries;
        #endregion

        #region Methods

        /// <summary>
        /// Only checks the provider field; it loads nothing.
        /// </summary>
        public void Initialize()
        {
            if (_sourceProvider == null)
            {
                throw new InvalidOperationException("Could not find source provider.");
            }
        }

        /// <summary>
        /// Stamped on every PackageHolder that Load creates.
        /// </summary>
        public SqlServerVersion Version { get { return SqlServerVersion.Ssis2016; } }

        public PackageHolder Load(FileSystemObject packageReference)
        {
            object project;
            // The project comes back through the out parameter and travels in the holder, so
            // ExecuteTask and the property methods can resolve paths against it later.
            var package = _sourceProvider.LoadPackage(packageReference, out project);

            return new PackageHolder(package, project, Version);
        }

        public bool Execute(PackageHolder package, out string messages)
        {
            // A null holder throws, but a holder without a Dts Package returns false with a fixed
            // message instead.
            if (package == null)
            {
                throw new ArgumentNullException("package");
            }

            var wrapperPackage = package.Package as Package;

            if (wrapperPackage != null)
            {
                // Collects the events raised during the run; its Messages text is returned
                // whatever the outcome.
                var ev = new PackageLoader.DtsEvents();

                var result = wrapperPackage.Execute(null, null, ev, null, null);

                messages = ev.Messages;

                // Completion counts as success alongside Success; Failure or Canceled gives false.
                return result == DTSExecResult.Success || result == DTSExecResult.Completion;
            }

            messages = "Could not load package";

            return false;
        }

        public bool ExecuteTask(PackageHolder package, string taskPath, out string messages)
        {
            if (package == null)
            {
                throw new ArgumentNullException("package");
            }

            var wrapperPackage = package.Package as Package;

            if (wrapperPackage != null)
            {
                var ev = new PackageLoader.DtsEvents();

                // Resolves taskPath against the holder's project and package; a path that finds
                // nothing, or finds an object that isn't an Executable, falls through to "Could
                // not find task".
                var task = _sourceProvider.GetObject(package.Project, wrapperPackage, taskPath) as Executable;

                if (task != null)
                {
                    var result = task.Execute(null, null, ev, null, null);

                    messages = ev.Messages;

                    var success = result == DTSExecResult.Success || result == DTSExecResult.Completion;

                    if (success)
                    {
                        // A run that Execute reports as Success or Completion is checked again
                        // against the container's own ExecutionResult; a non-container executable
                        // keeps the Execute result alone.
                        var taskContainer = task as DtsContainer;

                        if (taskContainer != null)
                        {
                            return taskContainer.ExecutionResult == DTSExecResult.Success ||
                                   taskContainer.ExecutionResult == DTSExecResult.Completion;
                        }
                    }

                    return success;
                }

                messages = "Could not find task";

                return false;
            }

            messages = "Could not load package";

            return false;
        }

        public SsisItem ReadMetadata(FileSystemObject location)
        {
            var root = ReadPackage(location);

            // A null tree from ReadPackage gives null metadata rather than an exception.
            if (root != null)
            {
                return ReadMetadata(root);
            }

            return null;
        }

        public SsisItem ReadMetadata(ICarbonObject packageObject)
        {
            if (packageObject == null)
            {
                throw new ArgumentNullException("packageObject");
            }

            return CreateChildItem(packageObject);
        }

        public ICarbonObject ReadCarbonTree(FileSystemObject location)
        {
            if (location == null)
            {
                throw new ArgumentNullException("location");
            }

            return ReadPackage(location);
        }

        /// <summary>
        /// Wraps the root in an SsisItem, flattens the whole item tree, and removes each event
        /// handler item whose Children is null or empty from its parent's list; an event handler
        /// holding a task stays. ToList takes all matches first, so removals happen after the
        /// search rather than during it.
        /// </summary>
        private static SsisItem CreateChildItem(ICarbonObject root)
        {
            var parent = new SsisItem(root);

            parent.Flatten(o => o.Children).Where(x => x.ItemType == SsisItemType.EventHandler && (x.Children == null || x.Children.Count == 0)).ToList().Each(
                x =>
                {
                    x.Parent.Children.Remove(x);
                });

            return parent;
        }

        public IEnumerable<IConnection> ReadConnectionStrings(FileSystemObject location)
        {
            if (location == null)
            {
                throw new ArgumentNullException("location");
            }

            var package = ReadPackage(location);

            var connections = new List<IConnection>();

            // A package that reads as null gives an empty list, not null.
            if (package == null)
            {
                return connections;
            }

            ObjectPathResolver.FindObjectsByPath(package, ConnectionmanagerObjectPath).Each(connectionManager =>
            {
                // A blank or missing connection string skips that manager, so only managers with a
                // usable string produce a Connection.
                var connectionString = GetPropertyOrEmptyString(connectionManager, ConnectionStringPropertyName);

                if (string.IsNullOrWhiteSpace(connectionString))
                {
                    return;
                }

                var providerInvariantName = GetProviderInvariantName(GetPropertyOrEmptyString(connectionManager, CreationNamePropertyName));

                connections.Add(new Connection
                {
                    ConnectionString = connectionString,
                    ProviderInvariantName = providerInvariantName
                });
            });

            return connections;
        }

        /// <summary>
        /// Looks up a property by key, ignoring case, takes the first match and returns
        /// string.Empty when none exists; a whitespace property name throws ArgumentNullException
        /// just like null. A matching property with a null value returns null, which both callers'
        /// IsNullOrWhiteSpace checks treat like empty.
        /// </summary>
        private static string GetPropertyOrEmptyString(ICarbonObject carbonObject, string propertyName)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            if (string.IsNullOrWhiteSpace(propertyName))
            {
                throw new ArgumentNullException("propertyName");
            }

            var property = carbonObject.Properties.FirstOrDefault(x => x.PropertyKey.Equals(propertyName, StringComparison.OrdinalIgnoreCase));

            if (property != null)
            {
                return property.Value;
            }

            return string.Empty;
        }

        private string GetProviderInvariantName(string creationName)
        {
            // Loaded once per instance on the first call and reused for every later connection.
            if (_providerEntries == null)
            {
                _providerEntries = ProviderEntryHelper.GetProviderEntries();
            }

            string getProviderInvariantName;

            if (string.IsNullOrWhiteSpace(creationName))
            {
                getProviderInvariantName = DefaultProviderInvariantName;
            }
            else
            {
                // Matches by containment after upper-casing both sides, and the first entry in the
                // helper's order wins: creation name "oledb" matches any entry whose name contains
                // "OLEDB", so if several do, the earliest is taken; no match falls back to
                // System.Data.OleDb.
                var entry = _providerEntries.FirstOrDefault(x => x.Name.ToUpperInvariant().Contains(creationName.ToUpperInvariant()));
                getProviderInvariantName = entry == null ? DefaultProviderInvariantName : entry.InvariantName;
            }
            
            return getProviderInvariantName;
        }

        private ICarbonObjectRoot ReadPackage(FileSystemObject location)
        {
            // Built and filled anew on each call, so every read applies the full filter list.
            var filterProvider = new SsisSessionFilterProvider();
            _filteredTypes.Each(x => filterProvider.AddObjectFilter(x, false));

            object project;

            // A loaded object that isn't a Package becomes null before SsisReader sees it; the
            // project is discarded here.
            var package = _sourceProvider.LoadPackage(location, out project) as Package;

            return SsisReader.ReadPackage(package, filterProvider);
        }

        public void SetProperty(PackageHolder package, string propertyPath, object value)
        {
            if (package == null)
            {
                throw new ArgumentNullException("package");
            }

            var wrapperPackage = package.Package as Package;

            // A holder without a Dts Package makes this call do nothing, with no error.
            if (wrapperPackage != null)
            {
                _sourceProvider.SetProperty(package.Project, wrapperPackage, propertyPath, value);
            }
        }

        public object GetProperty(PackageHolder package, string propertyPath)
        {
            if (package == null)
            {
                throw new ArgumentNullException("package");
            }

            var wrapperPackage = package.Package as Package;

            // Returns null when the holder has no Dts Package; a null from the source provider
            // looks the same to callers.
            if (wrapperPackage != null)
            {
                return _sourceProvider.GetProperty(package.Project, wrapperPackage, propertyPath);
            }

            return null;
        }

        public ISsisSourceProvider SourceProvider
        {
            get { return _sourceProvider; }
        }

        #endregion
    }
}
