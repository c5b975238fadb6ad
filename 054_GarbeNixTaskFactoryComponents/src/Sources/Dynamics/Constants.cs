namespace GarbeNix.TaskFactory.Components.Sources.Dynamics
{
    using System;

    /// <summary>
    /// Constants pertaining to the Dynamics source component
    /// </summary>
    public class Constants
    {
        /// <summary>
        /// Component name
        /// </summary>
        public const string ComponentName = "TF Dynamics Source";

        /// <summary>
        /// Batch size
        /// </summary>
        public const string BatchSize = "BatchSize";

        /// <summary>
        /// Name of the connection
        /// </summary>
        public const string ConnectionName = "DYNAMICSCONNECTION";

        /// <summary>
        /// Constant for the default Entity name
        /// </summary>
        public const string Entity = "Entity";

        /// <summary>
        /// Xml for a FetchXml Attribute tag
        /// </summary>
        public const string FetchAttribute = "<attribute name='{0}'/>";

        /// <summary>
        /// Xml for a FetchXml Entity tag
        /// </summary>
        public const string FetchEntity = 
            "<fetch mapping='logical' count='{0}' page='{1}' paging-cookie='{2}'><entity name='{3}'>{4}</entity></fetch>";

        /// <summary>
        /// Xml for a FetchXml Entity all tag
        /// </summary>
        public const string FetchEntityAll = 
            "<fetch mapping='logical'><entity name='{0}'><all-attributes/></entity></fetch>";

        /// <summary>
        /// Custom xml for Dynamics query or fetchxml
        /// </summary>
        public const string QueryXML = "QueryXML";

        /// <summary>
        /// Indicates mode for changes retrieval
        /// </summary>
        public const string GetChanges = "Get Changes";

        /// <summary>
        /// Indicates var in which token is stored
        /// </summary>
        public const string ChangesTokenVariable = "Changes Token Variable";

        /// <summary>
        /// Indicates filter query custom property name
        /// </summary>
        public const string FilterQuery = "FilterQuery";

        /// <summary>
        /// Indicates fetch mode custom property name
        /// </summary>
        public const string FetchMode = "FetchMode";

        /// <summary>
        /// Max batch size for query
        /// </summary>
        public const int MaxBatchSize = 5000;

        /// <summary>
        /// Fully qualified name of the icon to display as the component icon
        /// </summary>
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.DynamicsSource.ico";

        /// <summary>
        /// Name for the metadata column representing the type of row change (Add, Modify or Delete)
        /// </summary>
        public const string ChangeTypeColumnName = "changetype";

        /// <summary>
        /// Name for the column with the entity's id
        /// </summary>
        public const string EntityIdColumnName = "entityid";

        /// <summary>
        /// Warning format that occurs in pre-execute when a destination column may potentially be truncated
        /// </summary>
        public const string ColumnDataPotentialTruncationWarningFormat =
            @"Data sent to output column ""{0}"" may be truncated during execution.";

        /// <summary>
        /// Warning format that occurs in when a destination column is actually truncated during execute
        /// </summary>
        public const string ColumnDataTruncatedWarningFormat =
            @"Data sent to output column ""{0}"" was truncated.";

        /// <summary>
        /// The type name of the UI class to assign to this component
        /// </summary>
        public const string UITypeName =
            @"GarbeNix.TaskFactory.Components.UI.Sources.Dynamics.DynamicsSourceUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
