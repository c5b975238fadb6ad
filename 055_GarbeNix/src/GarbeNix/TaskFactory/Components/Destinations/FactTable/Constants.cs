using System;
using System.Linq;
using Microsoft.SqlServer.Dts.Runtime.Wrapper;

namespace GarbeNix.TaskFactory.Components.Destinations.FactTable
{
    /// <summary>
    /// Component constants
    /// </summary>
    public static class Constants
    {
        /// <summary>
        /// Icon to use on the component
        /// </summary>
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.FactTableDestination.ico";

        /// <summary>
        /// Name of the connection manager property stored in the component
        /// </summary>
        public const string PropertyDestinationConnectionManager = "DestinationConnectionManager";

        /// <summary>
        /// Name of the table name property stored in the component
        /// </summary>
        public const string PropertyDestinationTableName = "DestinationTableName";

        /// <summary>
        /// Name of connection manager component property
        /// </summary>
        public const string PropertyConnectionName = "FactTableDestinationConnection";

        /// <summary>
        /// The lookups collection component property name
        /// </summary>
        public const string Lookups = "Lookups";

        /// <summary>
        /// The ColumnLookup Property Name
        /// </summary>
        public const string ColumnLookup = "ColumnLookup";

        /// <summary>
        /// The property name that contains the destination field this source field is used to look up 
        /// </summary>
        public const string ColumnUsedInLookup = "Column Used In Lookup";

        /// <summary>
        /// The property name that contains the temporary Data Debug File Path
        /// </summary>
        public const string TempDataDebugFilePath = "Temporary Table Debug File Path";

        /// <summary>
        /// Property for setting flag to execute inserts
        /// </summary>
        public const string InsertAction = "Execute Inserts";

        /// <summary>
        /// Property for setting flag to execute updates
        /// </summary>
        public const string UpdateAction = "Execute Updates";

        /// <summary>
        /// The regular expression used to validate a lookup column
        /// </summary>
        public const string LookupColumnRegularExpression = @"\[([^\]]+)\].\[([a-zA-Z0-9\-_\s\.\$]+)\]";

        /// <summary>
        /// Name of the property that describes the before script (to be run immediately before any mods to the tables).
        /// </summary>
        public const string BeforeScript = "Before Script";

        /// <summary>
        /// Name of the property that describes the after script (to be run at the end of updates to the tables).
        /// </summary>
        public const string AfterScript = "After Script";

        /// <summary>
        /// Name of the property that indicates whether or not to fail the component upon failure of the before script
        /// </summary>
        public const string FailBeforeScript = "Fail Component If Before Script Throws Exception";

        /// <summary>
        /// Name of the property that indicates whether or not to fail the component upon failure of the after script
        /// </summary>
        public const string FailAfterScript = "Fail Component If After Script Throws Exception";

        /// <summary>
        /// The sql 2008 major version
        /// </summary>
        public const int Sql2008MajorVersion = 10;

        /// <summary>
        /// The UI type name for the component
        /// </summary>
        public const string UiTypeName = "GarbeNix.TaskFactory.Components.UI.Destinations.FactTable.FactTableDestinationUI, GarbeNix.TaskFactory.Components140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
