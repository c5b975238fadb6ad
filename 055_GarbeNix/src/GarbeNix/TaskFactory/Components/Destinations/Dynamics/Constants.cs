namespace GarbeNix.TaskFactory.Components.Destinations.Dynamics
{
    /// <summary>
    /// Constants for the Dynamics Destination Component
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// Connection Name
        /// </summary>
        public const string ConnectionName = "DYNAMICSCONNECTION";

        /// <summary>
        /// Destination Entity Name
        /// </summary>
        public const string DestinationEntity = "DestinationEntity";

        /// <summary>
        /// The specific action to perform, if different than the RecordAction
        /// </summary>
        public const string DestinationAction = "DestinationAction";

        /// <summary>
        /// Attribute or column property for the microsoft crm v5 assembly
        /// </summary>
        public const string AttributeProperty = "AttributeProperty";

        /// <summary>
        /// Dynamics Destination Component Object
        /// </summary>
        public const string ComponentObject = "ComponentObject";

        /// <summary>
        /// Batch Size
        /// </summary>
        public const string BatchSize = "BatchSize";

        /// <summary>
        /// Enable Duplicate Detection Rules
        /// </summary>
        public const string EnableDuplicateDetectionRules = "EnableDuplicateDetectionRules";

        /// <summary>
        /// Error Data - The Description column
        /// </summary>
        public const string ErrorDescription = "ErrorDescription";

        /// <summary>
        /// The Id column
        /// </summary>
        public const string ErrorId = "Id";

        /// <summary>
        /// The reference property from the mapping screen
        /// </summary>
        public const string ReferenceProperty = "ReferenceProperty";

        /// <summary>
        /// Icon file
        /// </summary>
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.DynamicsDestination.ico";

        /// <summary>
        /// The UI type name, used by the GAC
        /// </summary>
        public const string UITypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.DynamicsDestination.DynamicsDestinationUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
