namespace GarbeNix.TaskFactory.Components.Destinations.Marketo
{
    /// <summary>
    /// Constants for the component
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// The name of the marketo destination component
        /// </summary>
        public const string ComponentName = "TF Marketo Destination";

        /// <summary>
        /// Description of the marketo destination component
        /// </summary>
        public const string ComponentDescription = "Used to send data from Marketo's Rest API's";

        /// <summary>
        /// The connection string to use to connect to the marketo instance
        /// </summary>
        public const string ConnectionName = "MarketoConnection";

        /// <summary>
        /// The property name for destination object property on the component
        /// </summary>
        public const string DestinationObject = "Destination Object";

        /// <summary>
        /// Name of the property used to perform an action on a record mapping
        /// Ex. Insert, Update, Upsert, etc....
        /// </summary>
        public const string Action = "Action";

        /// <summary>
        /// The identity field for performing updates and deletes on a marketo destination object
        /// Ex. If one was inserting new leads, you'd ask Marketo for the id field of the newly added lead record.
        /// This field is for specifying the id field of the destination object.
        /// </summary>
        public const string DeleteBy = "DeleteBy";

        /// <summary>
        /// Property on the connection manager used to store the destination object endpoint
        /// </summary>
        public const string DestinationObjectEndPoint = "Destination Object Endpoint";

        /// <summary>
        /// A field on a destination that is an identity
        /// </summary>
        public const string IsIdField = "Is Id Field";

        /// <summary>
        /// A field that is used for deduping
        /// </summary>
        public const string IsDedupeField = "Is Dedupe Field";

        /// <summary>
        /// A field that is updateable
        /// </summary>
        public const string IsUpdateableField = "Is Updateable";

        /// <summary>
        /// Property on the connection manager used to store the destination describe object endpoint
        /// </summary>
        public const string DestinationObjectDescribeEndPoint = "Destination Object Describe Endpoint";

        /// <summary>
        /// Property on the connection manager used to store the destination describe object endpoints root json path
        /// </summary>
        public const string DestinationObjectDescribeEndPointRootJsonPath =
            "Destination Object Describe Endpoint Root Json Path";

        /// <summary>
        /// Property on the component for the batch size setting
        /// </summary>
        public const string BatchSize = "Batch Size";

        /// <summary>
        /// The result output name
        /// </summary>
        public const string SuccessOutputName = "Marketo Destination Success Output";

        /// <summary>
        /// The id column name
        /// </summary>
        public const string SuccessOutputIdColumnName = "Id";

        /// <summary>
        /// The status column name
        /// </summary>
        public const string StatusColumnName = "Status";

        /// <summary>
        /// The reason for the status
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
        /// The Mapping Lineage ID
        /// </summary>
        public const string MappingLineageId = "Mapping Lineage ID";

        /// <summary>
        /// The icon file to use for the component
        /// </summary>
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.MarketoDestination.ico";

        /// <summary>
        /// The UI type name for the component
        /// </summary>
        public const string UiTypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.Marketo.MarketoDestinationUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
