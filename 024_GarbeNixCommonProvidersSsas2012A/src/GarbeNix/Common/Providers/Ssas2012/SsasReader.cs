// ReSharper disable MergeIntoNegatedPattern
// ReSharper disable MergeIntoPattern
namespace GarbeNix.Common.Providers.Ssas2012
{ 
    #region Using Directives

    using System;
    using System.Collections.Generic;
    using System.Data.Common;
    using System.Diagnostics.CodeAnalysis;
    using System.Security;
    using GarbeNix.CarbonFramework;
    using GarbeNix.CarbonFramework.Providers;
    using GarbeNix.Common.Helper;
    using GarbeNix.Common.Providers.Ssas2012.AmoExtract;

    #endregion

    /// <summary>
    /// Extracts and reads objects from Ssas.
    /// </summary>
    public class SsasReader : ObjectReaderBase
    {
        /// <summary>
        /// Used as the display name of the read root and of the browse node, whichever constructor
        /// ran.
        /// </summary>
        private readonly string _serverName;
        /// <summary>
        /// The string handed to Server.Connect in both ProcessServer and ReadBrowseRoot.
        /// </summary>
        private readonly string _connectionString;
        private readonly Guid _providerUniqueId;
        /// <summary>
        /// Set by each constructor and read only in ProcessServer to choose the ServerLocation
        /// property; the public setter can change it after construction.
        /// </summary>
        public bool IsAzure { get; set; }

        public SsasReader(string serverName, IFilterProvider filterProvider, Guid uniqueId) : base(filterProvider, new ReferenceResolver())
        {
            // The server name doubles as the connection string and is passed unchanged to Connect.
            _connectionString = _serverName = serverName;
            IsAzure = false;
            _providerUniqueId = uniqueId;
        }

        /// <summary>
        /// Builds an MSOLAP connection string from the server name and credentials, and marks the
        /// reader as Azure.
        /// </summary>
        public SsasReader(string serverName,
          string userName,
          SecureString password,
          bool integratedSecurity,
          IFilterProvider filterProvider, 
          Guid uniqueId)
          : base(filterProvider, new ReferenceResolver())
        {
            _serverName = serverName;
            IsAzure = true;
            _providerUniqueId = uniqueId;
        
            // Starts with only Provider and Data Source, which is the whole string when
            // integratedSecurity is true.
            var builder = new DbConnectionStringBuilder
                        {
                            {"Provider", "MSOLAP"},
                            {"Data Source", serverName}
                        };
            // Credential keys are added only when integrated security is off.
            if (!integratedSecurity)
            {
                builder.Add("User ID", userName);
                // The builder takes plain values, so the SecureString is converted to a regular
                // string here.
                builder.Add("Password", password.ConvertToInsecureString());
                builder.Add("Persist Security Info", true);
                builder.Add("Impersonation Level", "Impersonate");
            }
            _connectionString = builder.ConnectionString;
        }
        /// <summary>
        /// Reads the objects from Ssas.
        /// </summary>
        /// <param name="preFilterProvider"> </param>
        /// <param name="referenceResolver"> </param>
        /// <returns>
        /// The root of the analysis services objects.
        /// </returns>
        protected override ICarbonObjectRoot ReadObjectsInternal(IFilterProvider preFilterProvider,
                                                                    IReferenceResolver referenceResolver)
        {
            // The root is named after the server, typed as the AMO Server, and tagged with the
            // provider id passed to the constructor.
            ICarbonObjectRoot root = new CarbonObjectRoot(_serverName, typeof(global::Microsoft.AnalysisServices.Server), _providerUniqueId);

            ProcessServer(root, preFilterProvider, referenceResolver);

            return root;
        }

        private void ProcessServer(ICarbonObject carbonObject, IFilterProvider preFilterProvider, IReferenceResolver referenceResolver)
        {
// ReSharper disable UseObjectOrCollectionInitializer
            using (var server = new global::Microsoft.AnalysisServices.Server())
// ReSharper restore UseObjectOrCollectionInitializer
            {
                // The connection lasts only as long as the using block, so all reading must happen
                // before it closes.
                server.Connect(_connectionString);
                // Fills the root from the connected server through AmoServer.Read, applying the
                // pre-filter and resolver passed down from ReadObjectsInternal.
                ProviderExtractBase.LoadObject(server, carbonObject, AmoServer.Read, preFilterProvider, this, referenceResolver, 0, 1);
                // Comes from the IsAzure flag rather than from the server, and is set after the
                // load.
                carbonObject.Properties.Set("ServerLocation", IsAzure ? global::Microsoft.AnalysisServices.ServerLocation.Azure.ToString() : global::Microsoft.AnalysisServices.ServerLocation.OnPremise.ToString());
            }
        }

        /// <summary>
        /// Initial read of server to determine filterable items.
        /// </summary>
        /// <param name="excludedTypes">Types excluded from the dynamic browse skeleton tree.</param>
        /// <returns><see cref="DynamicCarbonObjectNode"/></returns>
        [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "excludedTypes", Justification = "To be investigated")]
        public DynamicCarbonObjectNode ReadBrowseRoot(ISet<string> excludedTypes)
        {

// ReSharper disable UseObjectOrCollectionInitializer
            var server = new global::Microsoft.AnalysisServices.Server();
// ReSharper restore UseObjectOrCollectionInitializer
            server.Connect(_connectionString);

            // The server is not in a using block because the delegate captures it and keeps using
            // it after this method returns. Each time the node calls the delegate, it reads child
            // nodes through that same connection and filters them with the same excludedTypes set.
            return new DynamicCarbonObjectNode(_serverName, typeof(global::Microsoft.AnalysisServices.Server), null, true, (parent, t) => AmoServer.ReadDynamicNodes(server, parent, excludedTypes));
        }
    }
}
