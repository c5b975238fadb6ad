/*
 * String keys and settings for the fact table destination component: the embedded icon resource
 * name, property and option names, a pattern for bracketed lookup column references, a SQL Server
 * version number and the name of its UI type.
 */
namespace GarbeNix.TaskFactory.Components.Destinations.FactTable
{
    public class Constants
    {
        public const string IconFile = "GarbeNix.TaskFactory.Components.Resources.FactTableDestination.ico";
        public const string PropertyDestinationConnectionManager = "DestinationConnectionManager";
        public const string PropertyDestinationTableName = "DestinationTableName";
        public const string PropertyConnectionName = "FactTableDestinationConnection";
        public const string Lookups = "Lookups";
        public const string ColumnLookup = "ColumnLookup";
        public const string ColumnUsedInLookup = "Column Used In Lookup";
        public const string TempDataDebugFilePath = "Temporary Table Debug File Path";
        public const string InsertAction = "Execute Inserts";
        public const string UpdateAction = "Execute Updates";
        /// <summary>
        /// Captures two bracketed names joined by one character, e.g. "[Customer].[Customer Key]"
        /// gives "Customer" and "Customer Key"; the second part allows only letters, digits,
        /// hyphen, underscore, whitespace, dot and dollar.
        /// </summary>
        public const string LookupColumnRegularExpression = "\\[([^\\]]+)\\].\\[([a-zA-Z0-9\\-_\\s\\.\\$]+)\\]";
        public const string BeforeScript = "Before Script";
        public const string AfterScript = "After Script";
        public const string FailBeforeScript = "Fail Component If Before Script Throws Exception";
        public const string FailAfterScript = "Fail Component If After Script Throws Exception";
        /// <summary>
        /// SQL Server 2008 reports major version 10.
        /// </summary>
        public const int Sql2008MajorVersion = 10;
        /// <summary>
        /// Assembly-qualified name, so the type name, assembly name, version and public key token
        /// must all match the UI assembly exactly.
        /// </summary>
        public const string UiTypeName =
            "GarbeNix.TaskFactory.Components.UI.Destinations.FactTable.FactTableDestinationUI, GarbeNix.TaskFactory.Components120.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39";
    }
}
