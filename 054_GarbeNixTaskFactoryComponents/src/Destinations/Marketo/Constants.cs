namespace GarbeNix.TaskFactory.Components.Destinations.Marketo
{
    /// <summary>
    /// Constants
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// The component name
        /// </summary>
        public const string ComponentName = "TF Marketo Destination";

        /// <summary>
        /// The component description
        /// </summary>
        public const string ComponentDescription = "Used to send data from Marketo's Rest API's";

        /// <summary>
        /// The connection name
        /// </summary>
        public const string ConnectionName = "MarketoConnection";

        /// <summary>
        /// The destination object
        /// </summary>
        public const string DestinationObject = "Destination Object";

        /// <summary>
        /// The action
        /// </summary>
        public const string Action = "Action";

        /// <summary>
        /// The delete by
        /// </summary>
        public const string DeleteBy = "DeleteBy";

        /// <summary>
        /// The destination object end point
        /// </summary>
        public const string DestinationObjectEndPoint = "Destination Object Endpoint";

        /// <summary>
        /// The is id field
        /// </summary>
        public const string IsIdField = "Is Id Field";

        /// <summary>
        /// The is dedupe field
        /// </summary>
        public const string IsDedupeField = "Is Dedupe Field";

        /// <summary>
        /// The is updateable field
        /// </summary>
        public const string IsUpdateableField = "Is Updateable";

        /// <summary>
        /// The destination object describe end point
        /// </summary>
        public const string DestinationObjectDescribeEndPoint = "Destination Object Describe Endpoint";

        /// <summary>
        /// The destination object describe end point root json path
        /// </summary>
        public const string DestinationObjectDescribeEndPointRootJsonPath = "Destination Object Describe Endpoint Root Json Path";

        /// <summary>
        /// The batch size
        /// </summary>
        public const string BatchSize = "Batch Size";

        /// <summary>
        /// The success output name
        /// </summary>
        public const string SuccessOutputName = "Marketo Destination Success Output";

        /// <summary>
        /// The success output id column name
        /// </summary>
        public const string SuccessOutputIdColumnName = "Id";

        /// <summary>
        /// The status column name
        /// </summary>
        public const string StatusColumnName = "Status";

        /// <summary>
        /// The status reason message
        /// </summary>
        public const string StatusReasonMessage = "StatusReason";

        /// <summary>
        /// The round trip pause in seconds
        /// </summary>
        public const string RoundTripPauseInSeconds = "Round Trip Pause In Seconds";

        /// <summary>
        /// The destination object parameters
        /// </summary>
        public const string DestinationObjectParameters = "Destination Object Parameters";

        /// <summary>
        /// The mapping lineage id
        /// </summary>
        public const string MappingLineageId = "Mapping Lineage ID";

        /// <summary>
        /// The icon file
        /// </summary>
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.MarketoDestination.ico";

        /// <summary>
        /// The UI type name
        /// </summary>
        public const string UiTypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.Marketo.MarketoDestinationUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
