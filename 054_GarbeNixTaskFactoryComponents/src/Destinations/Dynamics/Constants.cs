using System;

namespace GarbeNix.TaskFactory.Components.Destinations.Dynamics
{
    /// <summary>
    /// Property and connection names shared by the destination component and its UI; changing a
    /// value breaks packages that already store the old name.
    /// </summary>
    public class Constants
    {
        public const string ConnectionName = "DYNAMICSCONNECTION";
        public const string DestinationEntity = "DestinationEntity";
        public const string DestinationAction = "DestinationAction";
        public const string AttributeProperty = "AttributeProperty";
        public const string ComponentObject = "ComponentObject";
        public const string BatchSize = "BatchSize";
        public const string EnableDuplicateDetectionRules = "EnableDuplicateDetectionRules";
        // The error fields on the error row. 
        public const string ErrorDescription = "ErrorDescription";
        /// <summary>
        /// The error column is named "Id", not "ErrorId".
        /// </summary>
        public const string ErrorId = "Id";

        public const string ReferenceProperty = "ReferenceProperty";

        // This is the name of the icon that will be used for the component.
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.DynamicsDestination.ico";

        // This is the UI type name for the component.
        public const string UITypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.DynamicsDestination.DynamicsDestinationUI, GarbeNix.TaskFactory.Components120.UI, " +
             "Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
