/*
 * Gathers the string and numeric constants that the components share: custom property names looked
 * up on pipeline columns, placeholder entries for variable and connection pickers, connection type
 * strings, filter operator labels, and component type names and identifiers. These are const
 * fields, so each value is copied into every assembly that uses it at compile time, and a change
 * here needs those callers rebuilt before they see it.
 */
using System;

namespace GarbeNix.TaskFactory
{
	public class GlobalConstants
	{
        /// <summary>
        /// Version and SQL_ASM_VERSION are plain strings rather than parsed version objects, so
        /// they compare and concatenate as text.
        /// </summary>
        public const string Version = "140";

        public const string ICO_OPEN_FOLDER = "openfolder";
        public const string OUTPUT_COLUMN_IGNORE = "<ignore>";
        public const string OLEDB_STRING = "OleDb";

        /// <summary>
        /// These names must match custom property names exactly, because lookups such as
        /// MetadataHelpers.GetCustomPropertyInCollection compare names with ==, which is
        /// case-sensitive.
        /// </summary>
        public const string PROPERTY_COLUMN_DESTINATIONCOLUMN = "DestinationColumn";
        public const string PROPERTY_COLUMN_ISKEYCOLUMN = "IsKeyColumn";
        public const string PROPERTY_COLUMN_ISIDENTITYCOLUMN = "IsIdentityColumn";
        public const string PROPERTY_COLUMN_USEASUPDATEMATCHCOLUMN = "UseAsUpdateMatchColumn";
        public const string PROPERTY_COLUMN_DESTINATIONUPDATEMETHODCOLUMN = "UpdateMethodDestinationColumn";


        public const string SELECT_NEW_VARIABLE = "<Select Variable>";
        public const string CREATE_NEW_VARIABLE = "<Create New Variable...>";

        public const string NEW_ADO_CONNECTION = "<Create New ADO.net Connection>";
        public const string NEW_EMAIL_CONNECTION = "<Create New Email Connection>";
        public const string NEW_OLEDB_CONNECTION = "<Create New OLEDB Connection>";
        public const string NEW_ORACLE_ADO_CONNECTION = "<Create New Oracle ADO.NET Connection>";
        public const string SELECT_CONNECTION_MANAGER = "<Select Connection Manager>";

        /// <summary>
        /// The ADO.NET connection types share the ADO.NET: prefix followed by a provider name,
        /// while OLEDB_CONNECTION_TYPE carries no prefix.
        /// </summary>
        public const string ADO_NET_SQL_CONNECTION_TYPE = "ADO.NET:SQL";
        public const string ADO_NET_SQL_CLIENT_CONNECTION_TYPE = "ADO.NET:System.Data.SqlClient";
        public const string PROPERTY_OUTPUT_LINEAGEID = "OutputLineageID";
        public const string PROPERTY_INPUT_COLUMNID = "InputColumnID";
        public const string ADO_NET_OLEDB_CLIENT_CONNECTION_TYPE = "ADO.NET:System.Data.OleDb.OleDbConnection";
        public const string ADO_NET_ORACLE_CLIENT_CONNECTION_TYPE = "ADO.NET:Oracle.DataAccess.Client";

        public const string OLEDB_CONNECTION_TYPE = "OLEDB";

        public const string FILTER_GREATER_THAN = "Greater Than";
        public const string FILTER_LESS_THAN = "Less Than";
        public const string FILTER_EQUALS = "Equals";
        public const string FILTER_CONTAINS = "Contains";
        public const string FILTER_STARTS_WITH = "Starts With";
        public const string FILTER_ENDS_WITH = "Ends With";
        public const string FILTER_AFTER = "After";
        public const string FILTER_BEFORE = "Before";
        public const string FILTER_SENT_ON = "Sent On";
        public const string FILTER_EXISTS = "Exists";
        public const string FILTER_DOESNT_EXIST = "Does Not Exist";


        public const uint DTS_PIPELINE_CTR_ROWSWRITTEN = 103;


        public const string CONTACT_INFO = "Example Vendor, Inc; Task Factory (c) 2009 - 2017 Example Vendor, Inc; http://www.vendor.example;support@vendor.example";

        /// <summary>
        /// These fully qualified type names are held as strings and are not checked at compile
        /// time, so renaming the type they name will not cause a build error here.
        /// </summary>
        public const string DynamicDataComponentSourceTypeName = "PW.TaskFactory.PlaceholderSource.PlaceholderSource";
        public const string DynamicDataComponentTargetName = "PW.TaskFactory.TerminatorDestination.TerminatorDestination";
        public const string ManagedComponentId = "{8DC69D45-2AD5-40C6-AAEC-25722F92D6FC}";

        public const string SQL_ASM_VERSION = "14.0.0.0";

    }
}
