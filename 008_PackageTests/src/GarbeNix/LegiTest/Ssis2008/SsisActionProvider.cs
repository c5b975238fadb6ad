namespace GarbeNix.LegiTest.Ssis2008
{
    using System;
    using System.ComponentModel.Composition;
    using System.Collections.Generic;
    using System.Linq;
    using Contracts.Core;
    using Core.AssetGatherers;
    using Core.Helper;
    using Common;
    using Common.Enums;
    using Common.Helper;
    using Common.Providers.Ssis.Helpers;
    using Common.Sql.Interface;
    using Common.Wrappers;
    using CarbonFramework;
    using Microsoft.SqlServer.Dts.Runtime;
    using Ssis;

    using SSIS2008Provider;

    /// <summary>
    /// Principle provider for package tests
    /// </summary>
    [Export(typeof(ISsisActionProvider))]
    public class SsisActionProvider : ISsisActionProvider
    {
        /// <summary>
        /// Provider name for the default ole db connection. String constant for connection managers that represent OLEDB connections.
        /// </summary>
        private const string oleDbConnectionProvider = "System.Data.OleDb";

        /// <summary>
        /// Access the connection managers of the package wherever they are
        /// </summary>
        private const string connectionManagerXPath = ".//[type() == \"Microsoft.SqlServer.Dts.Runtime.ConnectionManager\"]";

        /// <summary>
        /// String constant for the ConnectionString property
        /// </summary>
        private const string connectionStringPropertyName = "ConnectionString";

        /// <summary>
        /// String constant for the Creation Name property
        /// </summary>
        private const string connectionCreationNamePropertyName = "CreationName";

        /// <summary>
        /// cached provider entries
        /// </summary>
        private ProviderEntry[] providerEntries;

        /// <summary>
        /// package loader
        /// </summary>
        private readonly ISsisSourceProvider sourceProvider = new SsisSourceProvider(new GarbeNix.Common.Providers.Ssis.Helpers.PackageHelper());

        /// <summary>
        /// These are the types of package objects that must never hit load tree because
        /// they're way too implementation specific to be part of the tree.
        /// </summary>
        private readonly string[] filteredObjects = new[]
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
        /// init
        /// </summary>
        public void Initialize()
        {
            // The field is always set by its initializer, so this check guards only against a
            // state the constructor cannot produce.
            if (sourceProvider == null)
                throw new InvalidOperationException("Could not find source provider.");
        }

        public SqlServerVersion Version
        {
            get
            {
                return SqlServerVersion.Sql2008;
            }
        }

        public PackageHolder Load(FileSystemObject packageReference)
        {
            object project;
            // The project returned by the loader is kept with the package so that later lookups
            // and property access can use it.
            return new PackageHolder(sourceProvider.LoadPackage(packageReference, out project), project, Version);
        }

        public bool Execute(PackageHolder package, out string messages)
        {
            if (package == null)
                throw new ArgumentNullException("package");

            var dtspackage = package.Package as Package;
            if (dtspackage != null)
            {
                var events = new GarbeNix.Common.Providers.Ssis2017.PackageLoader.DtsEvents();
                // Completion is counted as success alongside Success, so a package that finishes
                // with a Completion result still passes.
                var packageResult = dtspackage.Execute(null, null, events, null, null);
                messages = events.Messages;
                return packageResult == DTSExecResult.Success || packageResult == DTSExecResult.Completion;
            }

            // A holder whose Package is not a runtime Package is reported as a failed run and does
            // not throw.
            messages = "Could not load package";
            return false;

        }

        public bool ExecuteTask(PackageHolder package, string taskPath, out string messages)
        {
            if (package == null)
                throw new ArgumentNullException("package");

            var dtspackage = package.Package as Package;
            if (dtspackage != null)
            {
                var events = new GarbeNix.Common.Providers.Ssis2017.PackageLoader.DtsEvents();
                // The task is looked up through the source provider by path; anything found there
                // that is not an Executable is treated as missing and reported as "Could not find
                // task".
                var task = sourceProvider.GetObject(package.Project, dtspackage, taskPath) as Executable;
                if (task != null)
                {
                    var packageResult = task.Execute(null, null, events, null, null);
                    messages = events.Messages;
                    var result = packageResult == DTSExecResult.Success || packageResult == DTSExecResult.Completion;
                    // A task can return Success or Completion from Execute while the container
                    // itself records a failed run, so containers are checked again against their
                    // ExecutionResult.
                    if (result)
                    {
                        var containerTask = task as DtsContainer;
                        if (containerTask != null)
                            return containerTask.ExecutionResult == DTSExecResult.Success ||
                                   containerTask.ExecutionResult == DTSExecResult.Completion;
                    }

                    // Non-container executables have no ExecutionResult of their own, so the
                    // Execute result alone decides.
                    return result;
                }

                messages = "Could not find task";
                return false;

            }

            messages = "Could not load package";
            return false;
        }

        /// <summary>
        /// Gets the ssis metadata for a given ssis package
        /// </summary>
        /// <param name="location">package location.</param>
        /// <returns>returns the ssis metadata for a given ssis package</returns>
        public SsisItem ReadMetadata(FileSystemObject location)
        {
            var tree = ReadPackageTree(location);
            // A package that cannot be read yields null rather than an exception.
            return tree == null ? null : ReadMetadata(tree);
        }

        /// <summary>
        /// Gets the ssis metadata for a given ssis package
        /// </summary>
        /// <param name="packageObject">package object.</param>
        /// <returns>returns the ssis metadata for a given ssis package</returns>
        /// <exception cref="System.ArgumentNullException">packageObject</exception>
        public SsisItem ReadMetadata(ICarbonObject packageObject)
        {
            if (packageObject == null)
                throw new ArgumentNullException("packageObject");

            var item = new SsisItem(packageObject);

            // The tree is flattened into a list first so that tasks can be removed from their
            // parents without changing a collection while it is being enumerated. Only tasks with
            // no children are dropped, which keeps containers that still hold something.
            item.Flatten(t => t.Children)
                .Where(x => x.ItemType == SsisItemType.Task && (x.Children == null || x.Children.Count == 0))
                .ToList()
                .Each(x => x.Parent.Children.Remove(x));

            return item;
        }

        /// <summary>
        /// This loads the SSIS package into a carbon tree
        /// </summary>
        /// <param name="location">The location of the package</param>
        /// <returns></returns>
        public ICarbonObject ReadCarbonTree(FileSystemObject location)
        {
            if (location == null)
                throw new ArgumentNullException("location");

            return ReadPackageTree(location);
        }

        /// <summary>
        /// This reads connection string info from the passed in package
        /// </summary>
        /// <param name="location">SSIS package</param>
        /// <returns></returns>
        public IEnumerable<IConnection> ReadConnectionStrings(FileSystemObject location)
        {
            if (location == null)
                throw new ArgumentNullException("location");

            var tree = ReadPackageTree(location);

            var connections = new List<IConnection>();

            // An unreadable package yields an empty list rather than null.
            if (tree == null)
            {
                return connections;
            }


            // Connection managers are found at any depth, not only at package level.
            ObjectPathResolver.FindObjectsByPath(tree, connectionManagerXPath)
                .Each((connectionManager) =>
                {
                    var connectionString = GetProperty(connectionManager, connectionStringPropertyName);
                    // Connection managers without a connection string are skipped, so the list can
                    // be shorter than the number of managers.
                    if (string.IsNullOrWhiteSpace(connectionString))
                    {
                        return;
                    }

                    string providerInvariantName = GetProviderName(GetProperty(connectionManager, connectionCreationNamePropertyName));

                    connections.Add(new Connection()
                        {
                            ConnectionString = connectionString,
                            ProviderInvariantName = providerInvariantName
                        });
                });

            return connections;
        }

        /// <summary>
        /// Gets the named property from a carbon object.
        /// </summary>
        /// <param name="carbonObject"></param>
        /// <param name="propertyName"></param>
        /// <returns></returns>
        private static string GetProperty(ICarbonObject carbonObject, string propertyName)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            if (string.IsNullOrWhiteSpace(propertyName))
            {
                throw new ArgumentNullException("propertyName");
            }

            // Property keys are compared without regard to case. A missing property gives an empty
            // string, which callers treat as absent.
            var property = carbonObject.Properties.FirstOrDefault(x => x.PropertyKey.Equals(propertyName, StringComparison.OrdinalIgnoreCase));
            return property == null ? string.Empty : property.Value;
        }

        #region Initialization
        /// <summary>
        /// From an invariant representation of a connection type, transforms this into a provider name
        /// </summary>
        /// <param name="invariant"></param>
        /// <returns></returns>
        private string GetProviderName(string invariant)
        {
            // The provider entries are read once, on first use, and kept for later calls.
            if (providerEntries == null)
            {
                providerEntries = ProviderEntryHelper.GetProviderEntries();
            }

            if (string.IsNullOrWhiteSpace(invariant))
            {
                return oleDbConnectionProvider;
            }
            // The match is a case-insensitive substring test, so the first provider entry whose
            // name contains the creation name wins. The order of the entries therefore decides
            // between several partial matches.
            var entry = providerEntries.FirstOrDefault(x => x.Name.ToUpperInvariant().Contains(invariant.ToUpperInvariant()));
            // Unknown creation names fall back to OLE DB, as empty ones do, so every returned
            // connection always carries a provider name.
            return entry == null ? oleDbConnectionProvider : entry.InvariantName;
        }

        /// <summary>
        /// Reads the package asset and returns a carbon root representing the objects part of it and read into the tree.
        /// </summary>
        /// <param name="location">A reference to the file to read</param>
        /// <returns>A carbon tree representing the package</returns>
        private ICarbonObjectRoot ReadPackageTree(FileSystemObject location)
        {
            // A new filter is built on every read, so the excluded object types are applied to
            // each package tree separately.
            var filter = new GarbeNix.Common.Providers.Ssis2017.SsisSessionFilterProvider();

            // The flag passed with each type name excludes it, keeping configurations, logging,
            // expressions, parameters and diagram data out of the tree.
            filteredObjects.Each(x => filter.AddObjectFilter(x, false));

            object project;

            // A loaded object that is not a runtime Package reaches the reader as null.
            return SsisReader.ReadPackage(sourceProvider.LoadPackage(location, out project) as Microsoft.SqlServer.Dts.Runtime.Package, filter);
        }

        public void SetProperty(PackageHolder package, string propertyPath, object value)
        {
            if (package == null)
                throw new ArgumentNullException("package");

            // Holders of any other kind are silently ignored, with no error.
            if (package.Package is Package)
            {
                sourceProvider.SetProperty(package.Project, package.Package, propertyPath, value);
            }
        }

        public object GetProperty(PackageHolder package, string propertyPath)
        {
            if (package == null)
                throw new ArgumentNullException("package");

            // A holder that does not contain a runtime Package gives null instead of a property
            // value.
            return package.Package is Package ? sourceProvider.GetProperty(package.Project, package.Package, propertyPath) : null;
        }

        public ISsisSourceProvider SourceProvider
        {
            get
            {
                return sourceProvider;
            }
        }
        #endregion
    }
}
