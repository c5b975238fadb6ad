using System.ComponentModel;

namespace GarbeNix.TaskFactory.Components.Sources.Dynamics
{
    /// <summary>
    /// Component Constants
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// The components display name
        /// </summary>
        public const string ComponentName = "TF Dynamics Source";

        /// <summary>
        /// Property For Batch Size
        /// </summary>
        public const string BatchSize = "BatchSize";

        /// <summary>
        /// The name of the connection manager used in the package
        /// </summary>
        public const string ConnectionName = "DYNAMICSCONNECTION";

        /// <summary>
        /// The entity to query from
        /// </summary>
        public const string Entity = "Entity";

        /// <summary>
        /// Fetch Attribute Xml
        /// </summary>
        public const string FetchAttribute = @"<attribute name='{0}'/>";

        /// <summary>
        /// Fetch Entity
        /// </summary>
        public const string FetchEntity = @"<fetch mapping='logical' count='{0}' page='{1}' paging-cookie='{2}'><entity name='{3}'>{4}</entity></fetch>";

        /// <summary>
        /// Fetch Entity All
        /// </summary>
        public const string FetchEntityAll = @"<fetch mapping='logical'><entity name='{0}'><all-attributes/></entity></fetch>";

        /// <summary>
        /// Property for QueryXml
        /// </summary>
        public const string QueryXML = "QueryXML";

        /// <summary>
        /// Property for GetChanges
        /// </summary>
        public const string GetChanges = "Get Changes";

        /// <summary>
        /// The name of the property that holds the variable
        /// to store the token each execution if Get Changes is set to true
        /// </summary>
        public const string ChangesTokenVariable = "Changes Token Variable";

        /// <summary>
        /// The name of the property that holds the filter query
        /// </summary>
        public const string FilterQuery = "FilterQuery";

        /// <summary>
        /// The name of the property that defines the type of fetch xml support to use
        /// </summary>
        public const string FetchMode = "FetchMode";

        /// <summary>
        /// The fetch xml used for metadata lookups against dynamics
        /// </summary>
        public const string MetadataFetchXml = "Metadata Fetch Xml";

        /// <summary>
        /// Batch size for query
        /// </summary>
        public const int MaxBatchSize = 5000;

        /// <summary>
        /// Icon file
        /// </summary>
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.DynamicsSource.ico";

        /// <summary>
        /// The name of the change type column
        /// </summary>
        public const string ChangeTypeColumnName = "changetype";

        /// <summary>
        /// The name of the entity id column
        /// </summary>
        public const string EntityIdColumnName = "entityid";

        /// <summary>
        /// Pipeline warning mesage when column data mapping is preventing truncation
        /// </summary>
        public const string ColumnDataPotentialTruncationWarningFormat =
            "Data sent to output column \"{0}\" may be truncated during execution.";

        /// <summary>
        /// Pipeline information mesage when column data has been truncated
        /// </summary>
        public const string ColumnDataTruncatedWarningFormat =
            "Data sent to output column \"{0}\" was truncated.";

        /// <summary>
        /// The UI type name for the component
        /// </summary>
        public const string UITypeName = "GarbeNix.TaskFactory.Components.UI.Sources.Dynamics.DynamicsSourceUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";

        /// <summary>
        /// Open a query on a specific entity
        /// </summary>
        public const string QueryType = "Query Type";

        /// <summary>
        /// Execute the query on a specific entity
        /// </summary>
        public const string QueryEntity = "Query Entity";

    }
}
