/*
 * Holds a grid collection fetched by running a query against a database, and persists it as bytes
 * plus XML metadata for the connection settings. The grid lives either as raw bytes in _loadedData
 * or as a decoded GridCollection in _loadedValue. Grids decodes the bytes lazily and drops them
 * once decoded. WriteValue produces the stored bytes, running the query again when the dirty flag
 * is set or nothing is decoded; ReadValue takes bytes back and clears the flag. Refresh chains the
 * two to force a new fetch, and each fetch attempt stamps LastRefreshedDate, which raises
 * DateRefreshed.
 */
using System;
using System.Collections.Generic;
using System.CodeDom;
using System.Globalization;
using System.Security;
using System.Xml.Linq;
using GarbeNix.Common.Sql.RowStoreGrid;
using GarbeNix.Common.Wrappers;
using GarbeNix.LegiTest.Contracts;
using GarbeNix.LegiTest.Contracts.Core;
using GarbeNix.LegiTest.Core.Categories;
using GarbeNix.LegiTest.Core.Helper;
using GarbeNix.Common.Helper;

using System.Data.Common;
using GarbeNix.LegiTest.DataComparison.Helper;

namespace GarbeNix.LegiTest.Core.Assets
{
    public class GridCollectionAsset : BinaryAsset
    {
        internal const string DisplayName = "Grid Collection";
        
        // metadata keys
        
        internal const string IsDiskBasedAttributeName = "isDiskBased";
        
        internal const string ConnectionStringAttributeName = "connectionString";

        internal const string ProviderInvariantNameAttributeName = "providerInvariantName";
        
        internal const string QueryAttributeName = "query";

        internal const string LastRefreshedDateAttributeName = "lastRefreshedDate";

        public static readonly Guid UniqueAssetTypeId = new Guid("39B28054-0B57-4DD1-A062-ACE922CD2027");

        /// <summary>
        /// Serialized grid bytes not yet decoded; Grids turns them into _loadedValue on first
        /// access and then sets this to null.
        /// </summary>
        byte[] _loadedData;
        GridCollection _loadedValue;
        
        /// <summary>
        /// Set when a connection setting changes or Refresh runs, telling WriteValue to query again
        /// instead of reusing stored bytes; ReadValue and the Grids setter clear it.
        /// </summary>
        bool _dataIsDirty;
        bool _isDiskBased;
        string _providerInvariantName;
        string _connectionString;
        string _query;

        DateTime? _lastRefreshedDate;

        public GridCollectionAsset()
            : base(DisplayName, UniqueAssetTypeId, CoreAssetGroups.GridCollections)
        {
            // Default provider, which ReadAssetMetadata also falls back to when the attribute is
            // missing.
            ProviderInvariantName = "System.Data.SqlClient";
            TestCategory = DataManagementTestCategory.Instance;
            IconGeometry =
                "F1M8.218,4.351L1.227,4.512 1.227,1.992 8.218,1.347z M1.227,5.785L8.218,5.733 8.218,8.279 1.227,8.009z M1.227,9.272L8.218,9.65 8.218,12.613 1.227,11.748z M0,0.873L0,12.828 9.446,14 9.446,0z";
        }

        public GridCollection Grids
        {
            get
            {
                // First source is the bytes handed over by ReadValue, decoded with the current
                // IsDiskBased setting.
                if (_loadedValue == null && _loadedData != null)
                {
                    _loadedValue = GridCollection.ReadFromByteArray(_loadedData, IsDiskBased);
                    _loadedData = null;
                }
                // Second source is the owning collection reading this asset's content; whatever
                // bytes that leaves in _loadedData are decoded, and if there are none the getter
                // returns null.
                if (_loadedValue == null && OwningCollection != null)
                {
                    OwningCollection.ReadContentFor(this);
                    if (_loadedData != null)
                    {
                        _loadedValue = GridCollection.ReadFromByteArray(_loadedData, IsDiskBased);
                        _loadedData = null;
                    }
                }
                return _loadedValue;
            }
            set
            {
                // Assigning a grid directly clears the dirty flag, so WriteValue serializes this
                // value rather than querying the database.
                _loadedValue = value;
                _loadedData = null;
                _dataIsDirty = false;
            }
        }

        public override IEnumerable<string> ParameterizablePropertyNames
        {
            get
            {
                // No property is offered for parameterization, although Validate and WriteValue
                // still look up the three connection settings through the parameter provider.
                yield break;
            }
        }

        protected override IValidationResult Validate(IParameterProvider parameterProvider)
        {
            var result = ValidationResultFactory.Create(errors =>
            {
                // Each setting is looked up under this asset's UniqueId for the property named by
                // the lambda. The checks below are independent, so one pass can report up to three
                // errors.
                var providedConnectionString = parameterProvider.GetTypedParameter(UniqueId, () => this.ConnectionString);
                var providedQuery = parameterProvider.GetTypedParameter(UniqueId, () => this.Query);
                var providedProviderInvariantName = parameterProvider.GetTypedParameter(UniqueId, () => this.ProviderInvariantName);

                // Blank and invalid are exclusive, so a blank connection string reports only the
                // first message.
                if (String.IsNullOrWhiteSpace(providedConnectionString))
                {
                    errors.Add("No connection string entered");
                }
                else if (!ConnectionStringValidator.IsValid(providedConnectionString))
                {
                    errors.Add("Connection string not valid");
                }

                if (String.IsNullOrWhiteSpace(providedQuery))
                {
                    errors.Add("No query entered");
                }

                if (String.IsNullOrWhiteSpace(providedProviderInvariantName))
                {
                    errors.Add("No provider entered");
                }
                else if (!ConnectionStringValidator.IsValidProvider(providedProviderInvariantName))
                {
                    errors.Add(String.Format(CultureInfo.CurrentCulture, "Could not find provider '{0}'", providedProviderInvariantName));
                }
            });

            return result;
        }

        /// <summary>
        /// Triggers data retrieval of the grid by saving this asset (writing value) (again), which makes it reload.
        /// </summary>
        public void Refresh()
        {
            // Marking dirty first makes WriteValue run the query even if a grid is already
            // decoded; the resulting bytes then go through ReadValue, which clears the flag and
            // leaves decoding to Grids.
            _dataIsDirty = true;
            ReadValue(WriteValue());
        }

        public bool IsDiskBased
        {
            get { return _isDiskBased; }
            set
            {
                // This equality guard, like the ones on the other connection setters, means
                // assigning an unchanged value does not force a reload.
                if (_isDiskBased != value)
                {
                    _isDiskBased = value;
                    _dataIsDirty = true;
                }
            }
        }

        public string ProviderInvariantName
        {
            get { return _providerInvariantName; }
            set
            {
                if (_providerInvariantName != value)
                {
                    _providerInvariantName = value;
                    _dataIsDirty = true;
                }
            }
        }

        public string ConnectionString
        {
            get { return _connectionString; }
            set
            {
                if (_connectionString != value)
                {
                    _connectionString = value;
                    _dataIsDirty = true;
                }
            }
        }

        public string Query
        {
            get { return _query; }
            set
            {
                if (_query != value)
                {
                    _query = value;
                    _dataIsDirty = true;
                }
            }
        }

        /// <summary>
        /// Gets the last moment when data retrieval was attempted.
        /// </summary>
        public DateTime? LastRefreshedDate
        {
            get { return _lastRefreshedDate; }
            set
            {
                // DateRefreshed is raised only when the value actually changes.
                if (_lastRefreshedDate == value) { return; }
                _lastRefreshedDate = value;
                this.DateRefreshed.Raise(this);
            }
        }

        /// <summary>
        /// occurs when refresh happens
        /// </summary>
        public event EventHandler DateRefreshed;


        public override Type RuntimeType
        {
            get { return typeof(GridCollection); }
        }

        protected override CodeExpression ConvertFromStorageType(CodeExpression storageRetriever)
        {
            // Emits code that calls GridCollection.ReadFromByteArray on the stored bytes, with
            // IsDiskBased baked in as a literal taken when the code is generated.
            return new CodeMethodInvokeExpression(
                new CodeTypeReferenceExpression(typeof(GridCollection)),
                "ReadFromByteArray",
                storageRetriever,
                new CodePrimitiveExpression(IsDiskBased));
        }

        protected override byte[] WriteValue()
        {
            // Fast path: bytes exist, nothing is decoded and no setting changed, so the stored
            // bytes are returned without touching the database.
            if (_loadedValue == null && _loadedData != null && !_dataIsDirty)
            {
                return _loadedData;
            }

            // If the connection string or query is blank, no query runs and whatever _loadedValue
            // already holds is serialized below.
            if (_loadedValue == null || _dataIsDirty)
            {
                if (!String.IsNullOrWhiteSpace(ConnectionString) && !String.IsNullOrWhiteSpace(Query))
                {
                    try
                    {
                        // Without an owning suite there is no parameter provider, so the grid is
                        // cleared instead of loaded.
                        var owningSuite = this.EffectiveOwningSuite();
                        if (owningSuite != null)
                        {
                            var parameterProvider = owningSuite.CreateParameterProvider();

                            var providerInvariantName = parameterProvider.GetTypedParameter(this.UniqueId, () => this.ProviderInvariantName);
                            var connectionString = parameterProvider.GetTypedParameter(this.UniqueId, () => this.ConnectionString);
                            var query = parameterProvider.GetTypedParameter(this.UniqueId, () => this.Query);

                            // The fetch uses the settings resolved through the parameter provider,
                            // not the raw properties. It passes the same IsDiskBased flag that
                            // Grids and ConvertFromStorageType use when decoding bytes.
                            _loadedValue = GridCollectionLoader.LoadGrid(providerInvariantName, connectionString, query, IsDiskBased, 30);
                        }
                        else
                        {
                            // Put empty data set
                            _loadedValue = null;
                        }
                    }
                    catch (InvalidOperationException)
                    {
                        // Purposely do nothing if the database doesn't exist.
                        // Put empty data set
                        _loadedValue = null;
                    }
                    catch (DbException)
                    {
                        // Purposely do nothing if the database doesn't exist.
                        // Put empty data set
                        _loadedValue = null;
                    }

                    // The date is stamped after every attempt, including a caught failure or a
                    // missing suite, so it records when retrieval was tried rather than when it
                    // succeeded.
                    LastRefreshedDate = DateTime.Now;
                }
            }

            // A null grid is written as null rather than as an empty array.
            if (_loadedValue == null)
            {
                return null;
            }

            return _loadedValue.WriteToByteArray();
        }

        protected override void ReadValue(byte[] array)
        {
            // Keeps the bytes undecoded and clears the dirty flag, so an immediate WriteValue
            // returns them unchanged through the fast path.
            _loadedData = array;
            _loadedValue = null;
            _dataIsDirty = false;
        }

        /// <exception cref="ArgumentNullException"><paramref name="element"/> is null.</exception>
        protected override void WriteAssetMetadata(XElement element)
        {
            if (element == null) throw new ArgumentNullException("element");
            element.Add(IsDiskBased.ToXAttribute(IsDiskBasedAttributeName));
            element.Add(ConnectionString.ToXAttribute(ConnectionStringAttributeName));
            element.Add(Query.ToXAttribute(QueryAttributeName));
            element.Add(ProviderInvariantName.ToXAttribute(ProviderInvariantNameAttributeName));
            // The date is stored in UTC round-trip format, so a local 14:00 at UTC+2 is written as
            // 12:00 with a Z suffix; a missing date becomes an empty attribute.
            element.Add(LastRefreshedDate.HasValue 
                ? LastRefreshedDate.Value.ToUniversalTime().ToString("O", CultureInfo.InvariantCulture).ToXAttribute(LastRefreshedDateAttributeName)
                : string.Empty.ToXAttribute(LastRefreshedDateAttributeName));
        }

        protected override void ReadAssetMetadata(XElement element)
        {
            // Values are assigned through the property setters, so any that differ from the
            // current ones set the dirty flag.
            element.ParseChildAttribute(IsDiskBasedAttributeName, 
                XAttributeParsers.Boolean(x => this.IsDiskBased = x));
            this.ConnectionString = element.GetChildAttributeValue(ConnectionStringAttributeName);
            this.Query = element.GetChildAttributeValue(QueryAttributeName);
            this.ProviderInvariantName = element.GetChildAttributeValue(ProviderInvariantNameAttributeName) ?? "System.Data.SqlClient";
            var lastRefreshed = element.GetChildAttributeValue(LastRefreshedDateAttributeName);
            DateTime refreshedDate;
            // An empty or unparseable attribute leaves the date unchanged. A string with a Z
            // suffix parses back to local time, because no AdjustToUniversal style is given.
            if (DateTime.TryParse(lastRefreshed, null, DateTimeStyles.AssumeUniversal, out refreshedDate))
            {
                this.LastRefreshedDate = refreshedDate;
            }
        }
    }
}
