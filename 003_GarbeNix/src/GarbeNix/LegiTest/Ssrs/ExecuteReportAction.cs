/*
 * Defines a test step that runs a report on an SSRS server and also works out which database
 * connections that report uses. At generation time it emits a static call to
 * SsrsReportExecutor.ExecuteReport, passing the server address, the negotiate flag, the item path
 * and, if any exist, the report parameters. It stores that call's result in the test resources
 * under TargetResourceKey. Every setting lives in the option group built by GetCreationParameters,
 * and each property reads and writes that group by its string key. ReadConnections crawls the
 * report lazily: inline data sources come first, then each referenced shared data source is read
 * from the same server, and the combined results are deduplicated.
 */
using System;
using System.CodeDom;
using System.Collections.Generic;
using System.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Options;
using GarbeNix.Common.Providers.Ssrs;
using GarbeNix.Common.Serialization;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Contracts.Generation;
using GarbeNix.CarbonFramework;
using GarbeNix.CarbonFramework.Providers;
using GarbeNix.Common.ResourceLocations;
using GarbeNix.LegiTest.Core.Actions;
using GarbeNix.LegiTest.Core.AssetGatherers;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Elements;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.LegiTest.Core.Options;
using GarbeNix.LegiTest.Core.Schema;

namespace GarbeNix.LegiTest.Ssrs
{
    public class ExecuteReportAction : TestStepAction, IConnectionProvider
    {
        /// <summary>
        /// Assigned to Name in the constructor.
        /// </summary>
        internal const string ActionName = "Execute Report";

        /// <summary>
        /// Passed to the base constructor as the action type id, so every instance shares this
        /// value.
        /// </summary>
        public static readonly Guid UniqueActionTypeId = new Guid("53BA786E-7D81-40DB-A5A3-C5FE84D22CBD");

        /// <summary>
        /// Builds a new option group for each instance. The keys given here must match the string
        /// keys the properties below index by, or those properties will not find their values.
        /// </summary>
        private static IOptionGroup GetCreationParameters()
	    {
		    var options = new OptionGroup("ExecuteReportAction", "Execute report",
			    "Execute an SSRS Report");

	        options.Add(new StringOption("ReportServerAddress", "Report Server Address", "The SSRS Server on which to execute the report", String.Empty));
            options.Add(new StringOption("InitialPath", "Initial Path", "The path on the server from which to load items to choose from", String.Empty));
            options.Add(new StringOption("ItemPath", "Item Path", "The path of the report to run", String.Empty));
            // Key under which CreateStatements stores the generated call's result;
            // GeneratedTestResources declares a resource with this same key.
            options.Add(new GeneratedResourceKeyOption("TargetResourceKey", "Resource key", "The key to give to the report XML placed in the test resources"));
            options.Add(new BoolOption("UseNegotiate", "Use Negotiate", "True if negotiate should be used for connections", false));
            options.Add(new BoolOption("IsSharePoint", "Is SharePoint", "True if connecting to a SharePoint report server", false));
            // Starts as an empty list. ReportParameters exposes it without a setter, so callers
            // change the list itself rather than replacing it.
            options.Add(new ComposedOption<IList<SsrsReportParameter>>("Parameters", "Report Parameters", "Parameter values to supply to the report", new List<SsrsReportParameter>(), new SsrsParameterListOptionEditor()));

		    return options;
	    }

        public ExecuteReportAction()
            : base(UniqueActionTypeId, GetCreationParameters())
        {
            Name = ActionName;
            TestCategory = SsrsTestCategory.Instance;
#pragma warning disable 618
            // The assigned member is flagged obsolete (warning 618), so the warning is turned off
            // only around this one assignment.
            IconGeometry = "M4.4090002,10.42 L5.6880002,10.42 5.6880002,11.42 4.4090002,11.42 z M6.6890004,9.768 L7.9660003,9.768 7.9660003,11.42 6.6890004,11.42 z M8.9720004,8.1160001 L10.245,8.1160001 10.249,11.42 8.9760001,11.42 z M4.4090002,6.2340001 L6.4950001,6.2340001 6.4950001,7.1160001 4.4090002,7.1160001 z M4.4090002,4.3620001 L6.4950001,4.3620001 6.4950001,5.2440001 4.4090002,5.2440001 z M3.5500001,1.7809999 L8.1510003,1.7809999 12.83,6.4620003 12.83,14 1.8300001,14 1.8300001,5.351 3.089,4.091 3.089,12.74 11.57,12.74 11.57,7.1160001 7.4950001,7.1160001 7.4950001,3.0420001 4.1370001,3.0420001 4.4750001,2.7050002 z M0,0 L2.7070001,2.706 0,5.413 z";
#pragma warning restore 618
        }

        /// <summary>
        /// Only these three properties can be parameterized. That is why ValidateParameters
        /// resolves ReportServerAddress and ItemPath through the parameter provider while it checks
        /// TargetResourceKey directly.
        /// </summary>
        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                yield return PropertyHelper.GetPropertyName(() => ItemPath);
                yield return PropertyHelper.GetPropertyName(() => UseNegotiate);
                yield return PropertyHelper.GetPropertyName(() => ReportServerAddress);
            }
        }

        /// <summary>
        /// Yields exactly one statement. Arguments go in the order server address, negotiate flag,
        /// item path, then an optional parameter array, and the generated call depends on that
        /// order.
        /// </summary>
        public override IEnumerable<CodeStatement> CreateStatements(ITestSuiteContainer container, IGenerationContext context)
        {
            var callExpression = new CodeMethodInvokeExpression
            {
                Method = new CodeMethodReferenceExpression{ MethodName = "ExecuteReport", TargetObject = new CodeTypeReferenceExpression(typeof(SsrsReportExecutor))},
                Parameters =
                {
                    GetParameterExpression(() => ReportServerAddress),
                    GetParameterExpression(() => UseNegotiate),
                    GetParameterExpression(() => ItemPath)
                }
            };

            // A null or empty list gives a three-argument call; otherwise a fourth argument is
            // appended.
            if (ReportParameters != null && ReportParameters.Count > 0)
            {
                var reportParameters = new CodeArrayCreateExpression(typeof(SsrsReportParameter));
                foreach (var parameter in ReportParameters)
                {
                    // Each parameter's values become a string array of expanded string literals.
                    // For example, a parameter named Region with values A and B becomes new
                    // SsrsReportParameter("Region", new string[] { "A", "B" }).
                    var values = new CodeArrayCreateExpression(typeof(string));
                    parameter.Values.Each(x => values.Initializers.Add(ParameterProvider.GetExpandedStringLiteralExpression(x)));

                    reportParameters.Initializers.Add(new CodeObjectCreateExpression(typeof(SsrsReportParameter),
                        new CodePrimitiveExpression(parameter.Name), values));
                }

                // Added only on this branch, where the generated code builds SsrsReportParameter
                // objects.
                container.AddAssemblyReferenceFor(typeof(IXElementSerializable));
                callExpression.Parameters.Add(reportParameters);
            }

            // Whatever TestResources.Store builds from the key and the call expression is the only
            // statement returned.
            yield return context.TestResources.Store(TargetResourceKey, callExpression);
        }

        public override ElementEditor CreateUserEditorControl()
        {
            return new ExecuteReportEditor(this);
        }

        /// <summary>
        /// The server address and item path are resolved through the provider using this step's
        /// UniqueId, so parameterized values are the ones checked. Whitespace-only values count as
        /// missing, and all three errors can be reported together.
        /// </summary>
        protected sealed override IValidationResult ValidateParameters(IParameterProvider parameterProvider)
        {
            var result = ValidationResultFactory.Create(errors =>
            {
                if (String.IsNullOrWhiteSpace(parameterProvider.GetTypedParameter(UniqueId, () => ReportServerAddress)))
                {
                    errors.Add("No report server address specified");   
                }

                if (String.IsNullOrWhiteSpace(parameterProvider.GetTypedParameter(UniqueId, () => ItemPath)))
                {
                    errors.Add("No item path specified");
                }

                if (String.IsNullOrWhiteSpace(TargetResourceKey))
                {
                    errors.Add("No resource key specified");
                }
            });

            return result;
        }

        /// <summary>
        /// This property and the ones below hold no state of their own; they read and write the
        /// option group by key.
        /// </summary>
        public string TargetResourceKey
        {
            get { return CreationParameters.StringOptions["TargetResourceKey"]; }
            set { CreationParameters.StringOptions["TargetResourceKey"] = value; }
        }


        //Parameters
        public string ReportServerAddress
        {
            get { return CreationParameters.StringOptions["ReportServerAddress"]; }
            set { CreationParameters.StringOptions["ReportServerAddress"] = value; }
        }

        public string InitialPath
        {
            get { return CreationParameters.StringOptions["InitialPath"]; }
            set { CreationParameters.StringOptions["InitialPath"] = value; }
        }

        public string ItemPath
        {
            get { return CreationParameters.StringOptions["ItemPath"]; }
            set { CreationParameters.StringOptions["ItemPath"] = value; }
        }

        public bool UseNegotiate
        {
            get { return CreationParameters.BoolOptions["UseNegotiate"]; }
            set { CreationParameters.BoolOptions["UseNegotiate"] = value; }
        }

        public bool IsSharePoint
        {
            get { return CreationParameters.BoolOptions["IsSharePoint"]; }
            set { CreationParameters.BoolOptions["IsSharePoint"] = value; }
        }

        /// <summary>
        /// Getter only: the list returned is the one held in the option group, so changes to it
        /// persist.
        /// </summary>
        public IList<SsrsReportParameter> ReportParameters
        {
            get { return CreationParameters.ComposedOptions<IList<SsrsReportParameter>>()["Parameters"]; }
        }

        /// <summary>
        /// The step declares that it depends on no assets.
        /// </summary>
        public sealed override IEnumerable<Guid> GetUsedAssetUniqueIds()
        {
            yield break;
        }

        /// <summary>
        /// Declares exactly one string resource, under TargetResourceKey, matching the store in
        /// CreateStatements.
        /// </summary>
        public sealed override IEnumerable<ITestResource> GeneratedTestResources
        {
            get
            {
                yield return new TestResource(this, TargetResourceKey, typeof(string).FullName, "XML String");
            }
        }

        /// <summary>
        /// The guard runs eagerly and returns an empty sequence. The rest runs lazily, so each
        /// enumeration reads from the server again and compares connections with ConnectionComparer
        /// to remove duplicates.
        /// </summary>
        public IEnumerable<IConnection> ReadConnections()
        {
            if (String.IsNullOrWhiteSpace(ReportServerAddress) || String.IsNullOrWhiteSpace(ItemPath))
            {
                return Enumerable.Empty<IConnection>();
            }

            return ReadConnectionsInternal().Distinct(new ConnectionComparer());
        }

        /// <summary>
        /// Repeats the guard because, as an iterator, this method can be enumerated on its own.
        /// </summary>
        private IEnumerable<IConnection> ReadConnectionsInternal()
        {
            if (String.IsNullOrWhiteSpace(ReportServerAddress) || String.IsNullOrWhiteSpace(ItemPath))
            {
                yield break;
            }

            // The Uri constructor throws UriFormatException for an address that is not a valid
            // absolute URI. That happens during enumeration and is not caught here.
            var location = (WebLocation)Location.CreateLocation(ResourceLocationType.SsrsWebLocation);
            location.WebService = new Uri(ReportServerAddress);
            location.Path = ItemPath;

            // The same filter provider is reused for the shared data source reads below.
            var filterprovider = new FilterProvider(WellKnownRegister.CompatibilityGroups.Ssrs.CompatibilityGroupId);
            var reader = new SsrsReader(location, filterprovider, WellKnownRegister.Providers.Ssrs.UniqueId);

            IEnumerable<ICarbonObject> reports;

            // A CrawlerException ends the sequence with nothing yielded; other exceptions
            // propagate to the caller.
            try
            {
                reports = reader.ReadObjects();
            }
            catch (CrawlerException)
            {
                yield break;
            }

            // Only the first non-null object read is treated as the report.
            var report = reports.FirstOrDefault(x => x != null);
            if (report == null)
            {
                yield break;
            }

            // Provider entries are fetched once and shared by the local and shared lookups.
            var providerEntries = ProviderEntryHelper.GetProviderEntries();

            // Connections defined inside the report are yielded before any shared data source is
            // read.
            var localdataSources = ReadDataSourcesWithLocalConnectionString(report, providerEntries);

            foreach (var dataSource in localdataSources)
            {
                yield return dataSource;
            }

            // Duplicate references are removed before reading, so each shared data source is
            // fetched at most once per enumeration. Each also forces the lazy Distinct to run at
            // this point.
            var allDataSourceReferences = new List<string>();
            ReadDataSourceDefinitions(report).Distinct().Each(allDataSourceReferences.Add);

            foreach (var dataSourceFilename in allDataSourceReferences)
            {
                // Shared data sources name their provider in the "Extension" property, whereas
                // inline ones use "DataProvider".
                var dataSources = ReadSharedDataSources(ReportServerAddress, filterprovider, providerEntries, dataSourceFilename);
                foreach (var dataSource in dataSources)
                {
                    yield return dataSource;
                }
            }
        }

        /// <summary>
        /// Reads the single item at the referenced path on the report's server. It follows the same
        /// rules as the report read: a CrawlerException or no non-null object yields nothing.
        /// </summary>
        private static IEnumerable<IConnection> ReadSharedDataSources(string reportServerAddress,
            IFilterProvider filterprovider, IEnumerable<ProviderEntry> providerEntries, string dataSourceFilename)
        {
            var location = (WebLocation)Location.CreateLocation(ResourceLocationType.SsrsWebLocation);
            location.WebService = new Uri(reportServerAddress);
            location.Path = dataSourceFilename;

            var reader = new SsrsReader(location, filterprovider, WellKnownRegister.Providers.Ssrs.UniqueId);

            IEnumerable<ICarbonObject> objects;

            try
            {
                objects = reader.ReadObjects();
            }
            catch (CrawlerException)
            {
                yield break;
            }

            var dataSource = objects.FirstOrDefault(x => x != null);
            if (dataSource == null)
            {
                yield break;
            }

            var connection = CreateDataSource(dataSource, providerEntries, "Extension");
            if (connection != null)
            {
                yield return connection;
            }
        }
    
        private static IEnumerable<string> ReadDataSourceDefinitions(ICarbonObject report)
        {
            // Matches DataSource objects whose IsReference value is "True". Each yields its
            // DataSourceReference value, and objects whose reference is blank are skipped.
            const string objectPath = ".//[type() == \"Microsoft.ReportingServices.RdlObjectModel.DataSource\" && @IsReference.value() == \"True\"]";

            IEnumerable<ICarbonObject> foundObjects;

            try
            {
                foundObjects = ObjectPathResolver.FindObjectsByPath(report, objectPath);
            }
            catch (CrawlerException)
            {
                yield break;
            }

            foreach (var foundObject in foundObjects)
            {
                var providerProperty = foundObject.Properties.FirstOrDefault(x => x.PropertyKey == "DataSourceReference" && !String.IsNullOrWhiteSpace(x.Value));
                if (providerProperty == null)
                {
                    continue;
                }

                yield return providerProperty.Value;
            }
        }

        private static IEnumerable<IConnection> ReadDataSourcesWithLocalConnectionString(ICarbonObject report, ProviderEntry[] providerEntries)
        {
	        // Matches ConnectionProperties objects under a DataSource that have a non-empty
	        // ConnectString.
	        const string objectPath = ".//[type() == \"Microsoft.ReportingServices.RdlObjectModel.DataSource\"]/[type() == \"Microsoft.ReportingServices.RdlObjectModel.ConnectionProperties\" && @ConnectString.value() != \"\"]";
	        
            IEnumerable<ICarbonObject> foundObjects;

            try
            {
                foundObjects = ObjectPathResolver.FindObjectsByPath(report, objectPath);
            }
            catch (CrawlerException)
            {
                yield break;
            }

            foreach (var foundObject in foundObjects)
            {
                var connection = CreateDataSource(foundObject, providerEntries, "DataProvider");
                if (connection != null)
                {
                    yield return connection;
                }
            }
        }

        /// <summary>
        /// Returns null when there is no non-blank connection string, and callers drop nulls. The
        /// provider is matched by a case-insensitive substring of the entry name: "sql" matches an
        /// entry named "SqlClient Data Provider", and the first match wins. With no match,
        /// System.Data.SqlClient is used. An empty provider value matches the first entry, because
        /// every name contains the empty string.
        /// </summary>
        private static IConnection CreateDataSource(ICarbonObject carbonObject, IEnumerable<ProviderEntry> providerEntries, string dataProviderPropertyName)
        {
            var connectionString = ReadPropertyValue(carbonObject, "ConnectString");
            if (String.IsNullOrWhiteSpace(connectionString))
            {
                return null;
            }

            var dataProvider = ReadPropertyValue(carbonObject, dataProviderPropertyName);

            var providerEntry = providerEntries.FirstOrDefault(x => x.Name.ToUpperInvariant().Contains(dataProvider.ToUpperInvariant()));

            return new Connection { ConnectionString = connectionString, ProviderInvariantName = providerEntry == null ? "System.Data.SqlClient" : providerEntry.InvariantName };
        }

        /// <summary>
        /// Takes the first property with the given key whose value is non-blank, so a blank entry
        /// is passed over in favour of a later non-blank one. It returns an empty string instead of
        /// null, so ToUpperInvariant in CreateDataSource never gets null from here.
        /// </summary>
        private static string ReadPropertyValue(ICarbonObject carbonObject, string propertyName)
        {
            if (carbonObject == null)
            {
                throw new ArgumentNullException("carbonObject");
            }

            if (String.IsNullOrWhiteSpace(propertyName))
            {
                throw new ArgumentNullException("propertyName");
            }

            var carbonProperty = carbonObject.Properties.FirstOrDefault(x => x.PropertyKey == propertyName && !String.IsNullOrWhiteSpace(x.Value));
            if (carbonProperty != null)
            {
                return carbonProperty.Value;
            }

            return String.Empty;
        }
    }
}
