/*
 * Builds the SQL that opens a transaction, wraps a single statement inside it and closes it,
 * taking each piece from resource text chosen by server version. Only SqlServer2000 selects the
 * 2000 texts; every other value, including unknown or later versions, uses the 2005 texts. The
 * forData flag turns each "Schema" in the text into "Data", and GO separators are rewritten to the
 * configured batch separator. The overloads that take GenerationOptions read only its
 * BatchSeparator and always pass forData false.
 */
namespace Garvibex.SchemaEngine.Generation {
    using System;
    using GarbeNix.Common.Sql;
    using Properties;
    using Enumerations;
    using System.Diagnostics.CodeAnalysis;
    using System.ComponentModel;
    using Configuration;

    [ Localizable( false ) ]
    public static class TransactionHelper {

        private static string GetBatchedSql( string sql, string batchSeparator ) {
            // The resource texts are written with GO, so when the separator is GO they need no
            // rewriting.
            if( batchSeparator == "GO" ) {
                return sql;
            }

            // Only a GO that sits on a line of its own between CRLFs is replaced. For the
            // separator "BATCH", "\r\nGO\r\n" becomes "\r\nBATCH\r\n", while a GO at the very
            // start or end of the text stays unchanged.
            return sql.Replace( "\r\nGO\r\n", "\r\n" + batchSeparator + "\r\n" );
        }

        public static string GetTransactionManagementBeginSql( DatabaseServerVersion serverVersion, GenerationOptions options ) {
            return TransactionHelper.GetTransactionManagementBeginSql( serverVersion, options.BatchSeparator, false );
        }

        public static string GetTransactionManagementBeginSql( DatabaseServerVersion serverVersion, string batchSeparator, bool forData ) {
            // Unlike ScriptStorage, which uses a version comparison, this selects the 2000 text
            // only on exact equality with SqlServer2000.
            string sql = ( serverVersion == DatabaseServerVersion.SqlServer2000 ) ? Resources.SQLServer2000TransactionStart : Resources.SQLServer2005TransactionStart;

            if( forData ) {
                // String.Replace is ordinal and case-sensitive, so only the exact word "Schema"
                // changes.
                sql = sql.Replace( "Schema", "Data" );
            }

            return GetBatchedSql( sql, batchSeparator );
        }

        public static string GetTransactionManagedIntermediateSql( string sqlStatement, DatabaseServerVersion serverVersion, GenerationOptions options ) {
            return GetTransactionManagedIntermediateSql( sqlStatement, serverVersion, options.BatchSeparator, false );
        }


        public static string GetTransactionManagedIntermediateSql( string sqlStatement, DatabaseServerVersion serverVersion, string batchSeparator, bool forData ) {
            // For SQL Server 2000 the statement is followed only by a trailing block. Other
            // versions surround it with an opening and a closing block, and in that case forData
            // changes only the closing block.
            if( serverVersion == DatabaseServerVersion.SqlServer2000 ) {
                string sql = Resources.SQLServer2000TransactionIntermediate;

                if( forData ) {
                    sql = sql.Replace( "Schema", "Data" );
                }

                // A newline is added only when the statement lacks one, so the trailing block
                // always starts on its own line without leaving an empty line before it.
                if( sqlStatement.EndsWith( Environment.NewLine ) ) {
                    return sqlStatement + GetBatchedSql( sql, batchSeparator );
                }
                else {
                    return sqlStatement + Environment.NewLine + GetBatchedSql( sql, batchSeparator );
                }
            }
            else {
                string sqlTrail = Resources.SQLServer2005TransactionIntermediatePost;

                if( forData ) {
                    sqlTrail = sqlTrail.Replace( "Schema", "Data" );
                }

                if( sqlStatement.EndsWith( Environment.NewLine ) ) {
                    return GetBatchedSql( Resources.SQLServer2005TransactionIntermediatePre, batchSeparator ) + sqlStatement + GetBatchedSql( sqlTrail, batchSeparator );
                }
                else {
                    return GetBatchedSql( Resources.SQLServer2005TransactionIntermediatePre, batchSeparator ) + sqlStatement + Environment.NewLine + GetBatchedSql( sqlTrail, batchSeparator );
                }
            }
        }

        public static string GetTransactionManagementEndSql( DatabaseServerVersion serverVersion, GenerationOptions options ) {
            return TransactionHelper.GetTransactionManagementEndSql( serverVersion, options.BatchSeparator, false );
        }

        public static string GetTransactionManagementEndSql( DatabaseServerVersion serverVersion, string batchSeparator, bool forData ) {
            string sql = ( serverVersion == DatabaseServerVersion.SqlServer2000 ) ? Resources.SQLServer2000TransactionEnd : Resources.SQLServer2005TransactionEnd;
            
            if( forData ) {
                sql = sql.Replace( "Schema", "Data" );
            }

            return GetBatchedSql( sql, batchSeparator );
        }
    }
}
