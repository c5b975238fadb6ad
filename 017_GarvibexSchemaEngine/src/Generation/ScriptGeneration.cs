/*
 * Holds the generated SQL for one unit of schema or data change, together with the warnings raised
 * while producing it, and renders it into a final script. GetResultantSql assembles a header
 * comment, an optional warning list, the SET statements and each stored script. Each script can be
 * wrapped in transaction-management text from the resources and in sp_executesql, and an object
 * presence check can be placed before the first script. The header text and the presence check
 * both come from the generation type and the SysEntry, which may be null. The script, SET
 * statement and warning lists are returned directly, so anything callers add to them is rendered
 * too.
 */
namespace Garvibex.SchemaEngine.Generation {
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using GarbeNix.Common.Sql;
    using Properties;
    using Enumerations;
    using System.Text;
    using System.Globalization;
    using Configuration;
    using SchemaElements;
    using System.ComponentModel;

    /// <summary>
    /// Represents a generation warning that was issues during a ScriptStorage element's generation
    /// </summary>
    public class ScriptGenerationWarning {
        private readonly string _warningDescription;
        private readonly SysEntry _entry;
        private readonly ScriptGenerationWarningLevel _warningLevel;

        /// <summary>
        /// Stores the values as given without checks; the entry may be null and the description is
        /// expected to be already localised.
        /// </summary>
        public ScriptGenerationWarning( ScriptGenerationWarningLevel warningLevel, [ Localizable( true ) ] string warningDescription, SysEntry entry ) {
            _warningLevel = warningLevel;
            _warningDescription = warningDescription;
            _entry = entry;
        }

        public SysEntry Entry {
            get {
                return _entry;
            }
        }

        public string WarningDescription {
            get {
                return _warningDescription;
            }
        }

        public ScriptGenerationWarningLevel WarningLevel {
            get {
                return _warningLevel;
            }
        }
    }

    /// <summary>
    /// Represents a set of scripts corresponding to one "unit" of schema or data transformation
    /// </summary>
    public class ScriptStorage {
        private readonly SysEntry _entry;
        private readonly ScriptGenerationType _generationType;
        /// <summary>
        /// Each string is rendered as its own batch, followed by either the batch separator or a
        /// transaction block.
        /// </summary>
        private readonly List<string> _scripts = new List<string>();
        /// <summary>
        /// Filled only by the constructor that takes the QUOTED_IDENTIFIER and ANSI_NULLS flags;
        /// each statement is emitted once, ahead of all scripts.
        /// </summary>
        private readonly List<string> _setStatements = new List<string>();
        private readonly List<ScriptGenerationWarning> _warnings = new List<ScriptGenerationWarning>( 0 );
        private readonly DatabaseServerVersion _serverVersion = DatabaseServerVersion.Unknown;

        /// <summary>
        /// QUOTED_IDENTIFER and ANSI_NULLS set statements should specified in to the internal constructor for creating ScriptStorage from existing sql
        /// </summary>        
        internal ScriptStorage( IEnumerable<string> sqlStatementList, IEnumerable<ScriptGenerationWarning> warnings, SysEntry entry, DatabaseServerVersion serverVersion, ScriptGenerationType generationType ) {
			// A null script or warning sequence leaves the matching list empty instead of failing.
			if( sqlStatementList != null ) {
				_scripts.AddRange( sqlStatementList );
			}

			if( warnings != null ) {
				_warnings.AddRange( warnings );
			}

            _entry = entry;
            _serverVersion = serverVersion;
            _generationType = generationType;
        }

        [ Localizable( false ) ]
        internal ScriptStorage( IEnumerable<string> sqlStatementList, IEnumerable<ScriptGenerationWarning> warnings, SysEntry entry, DatabaseServerVersion serverVersion, ScriptGenerationType generationType, bool quotedIdentifierOn, bool ansiNullsOn )
			: this( sqlStatementList, warnings, entry, serverVersion, generationType ) {
            // For example, quotedIdentifierOn true and ansiNullsOn false give "SET
            // QUOTED_IDENTIFIER ON" followed by "SET ANSI_NULLS OFF".
            _setStatements.Add( "SET QUOTED_IDENTIFIER " + ( quotedIdentifierOn ? "ON" : "OFF" ) );
            _setStatements.Add( "SET ANSI_NULLS " + ( ansiNullsOn ? "ON" : "OFF" ) );
        }

        /// <summary>
        /// In preview mode only the raw scripts are listed, each followed by the batch separator.
        /// Otherwise the method adds the header, the warnings, the SET statements, the presence
        /// check, sp_executesql wrapping and transaction blocks as the options allow.
        /// </summary>
        public string GetResultantSql( GenerationOptions options, bool previewMode ) {
            if( options == null ) {
                throw new ArgumentNullException( "options" );
            }

            StringBuilder resultantSql = new StringBuilder( 512 );

            if( !previewMode ) {
                // Transaction wrapping applies when the option is on and the entry is either
                // missing or transactable for this server version.
                bool transactedCreationNeeded = 
                    options.UseTransactedSchemaModificationSql && ( ( _entry != null && _entry.IsTransactable( ServerVersion ) ) || _entry == null );

                // HeaderPlain is used when print statements are suppressed; it omits the
                // quote-escaped copy of the description that Header passes to its format string.
                resultantSql.AppendLine( options.SuppressPrintStatements ? this.HeaderPlain : this.Header );

                if( ( Warnings.Count > 0 ) && options.EmitGenerationWarningsInOutputSql ) {
                    // The warning-count line needs an entry for its object name, so without one
                    // only the individual warnings are listed.
                    if( _entry != null ) {
                        resultantSql.AppendFormat( CultureInfo.CurrentCulture, Strings.ScriptStorage____ATTENTION___0__warning_s__were_generated_while_creating_the_script_for__1_, Warnings.Count.ToString( CultureInfo.InvariantCulture ), _entry.ObjectDesriptiveName );

                        resultantSql.AppendLine();
                    }

                    foreach( ScriptGenerationWarning warning in Warnings ) {
                        resultantSql.AppendLine( string.Format( CultureInfo.CurrentCulture, Strings.ScriptStorage____WARNING___0_____1_, warning.WarningLevel, warning.WarningDescription ) );
                    }

                    resultantSql.AppendLine();
                }

                // Computed once, because the property builds its SQL again on every read.
                string objectPresenceCheck = ObjectPresenceCheck;
                foreach( string setStatement in _setStatements ) {
                    resultantSql.AppendLine( setStatement );
                    resultantSql.AppendLine( options.BatchSeparator );
                }

                // Lets the presence check be emitted only once, before the first script. For three
                // scripts the IF line appears once, ahead of the first script's statement.
                bool supportChecks = true;
                foreach( string script in _scripts ) {
                    // From SQL Server 2005 on, each script needs an opening transaction block
                    // before it; for older versions only a trailing block is added.
                    if( transactedCreationNeeded && VersionHelper.IsEqualToOrHigherThan( _serverVersion, DatabaseServerVersion.SqlServer2005 ) ) {
                        resultantSql.AppendLine( Resources.SQLServer2005TransactionIntermediatePre );
                    }

                    if( ( options.UseObjectPresenceChecks && !String.IsNullOrEmpty( objectPresenceCheck ) ) && supportChecks ) {
                        resultantSql.AppendLine( objectPresenceCheck );
                        supportChecks = false;
                    }

                    // Data store and restore scripts, and the foreign key and trigger toggles, are
                    // emitted as raw text. Every other type, including those not listed, is
                    // wrapped in sp_executesql.
                    switch( this.GenerationType ) {
                        case ScriptGenerationType.TableStore:
                        case ScriptGenerationType.TableRestore:
                        case ScriptGenerationType.TableStoreForClrTypeAlter:
                        case ScriptGenerationType.TableRestoreForClrTypeAlter:
                        case ScriptGenerationType.DisableForeignKeysForRestore:
                        case ScriptGenerationType.EnableForeignKeysForRestore:
                        case ScriptGenerationType.DisableDmlTriggersForRestore:
                        case ScriptGenerationType.EnableDmlTriggersForRestore:
                            resultantSql.AppendLine( script );
                            break;
                        case ScriptGenerationType.Alter:
                        case ScriptGenerationType.Create:
                        case ScriptGenerationType.CreatePostRestore:
                        case ScriptGenerationType.Drop:
                        case ScriptGenerationType.TransferSchema:
                        case ScriptGenerationType.AlterAuthorization:
                        case ScriptGenerationType.AlterAuthorizationPreDrop:
                        case ScriptGenerationType.Rename:
                        case ScriptGenerationType.ChangeUserLogin:
                        case ScriptGenerationType.AddXmlSchemaCollection:
                        case ScriptGenerationType.DropPostCreate:
                        case ScriptGenerationType.RemoveXmlSchemaCollection:
                        default:
                            resultantSql.AppendLine( EncapsulateSql( script ) );
                            break;
                    }
                    
                    // Each script ends with either the intermediate transaction block for its
                    // version or, without transaction wrapping, the batch separator.
                    if( transactedCreationNeeded ) {
                        resultantSql.AppendLine( VersionHelper.IsEqualToOrHigherThan( _serverVersion, DatabaseServerVersion.SqlServer2005 ) ? Resources.SQLServer2005TransactionIntermediatePost : Resources.SQLServer2000TransactionIntermediate );
                    }
                    else {
                        resultantSql.AppendLine( options.BatchSeparator );
                    }
                }
            }
            else {
                foreach( string script in _scripts ) {
                    resultantSql.AppendLine( script );
                    resultantSql.AppendLine( options.BatchSeparator );
                }
            }

            return resultantSql.ToString();
        }

        [ Localizable( false ) ]
        private static string EncapsulateSql( string sqlStatement ) {
            // The statement is placed in an N'' Unicode literal for sp_executesql, so
            // EscapeSqlQuotes is applied to it first to keep its quotes inside the literal.
            return "EXEC sp_executesql N'" + sqlStatement.EscapeSqlQuotes() + "'\r\n";
        }

        #region publicly available properties
        public List<string> Scripts {
            get { return _scripts; }
        }

        public List<string> SetStatements {
            get { return _setStatements; }
        }

        public string Header {
            get {
                string description = this.Description;

                // Generation types that have no description yield an empty header, which leaves
                // only a blank line at the top of the output.
                if( string.IsNullOrEmpty( description ) ) {
                    return string.Empty;
                }

                // The border matches the description's length, so a 20-character description gets
                // 20 dashes.
                string border = new string( '-', description.Length );
                // The third argument doubles single quotes so that the description can appear
                // inside a quoted SQL string.
                return string.Format( CultureInfo.CurrentCulture, Strings.ScriptStorage_CommentBlock, border, description, description.Replace( "'", "''" ) );
            }
        }

        public string HeaderPlain {
            get {
                string description = this.Description;

                if( string.IsNullOrEmpty( description ) ) {
                    return string.Empty;
                }

                string border = new string( '-', description.Length );
                return string.Format( CultureInfo.CurrentCulture, Strings.ScriptStorage_CommentBlockPlain, border, description );
            }
        }

        private string Description {
            get {
                string text;
                // Most cases read _entry's names and therefore need a non-null entry. The four
                // foreign key and DML trigger cases use fixed strings and need none, and unlisted
                // types give an empty description.
                switch( _generationType ) {
                    case ScriptGenerationType.Drop:
                    case ScriptGenerationType.DropPostCreate:
                        text = string.Format( CultureInfo.CurrentCulture, Strings.ScriptStorage_Dropping_object__0____1__, _entry.ObjectDesriptiveName, _entry.RepresentativeNoun );
                        break;
                    case ScriptGenerationType.Create:
                    case ScriptGenerationType.CreatePostRestore:
                        text = string.Format( CultureInfo.CurrentCulture, Strings.ScriptStorage_Creating_object__0____1__, _entry.ObjectDesriptiveName, _entry.RepresentativeNoun );
                        break;
                    case ScriptGenerationType.Alter:
                        text = string.Format( CultureInfo.CurrentCulture, Strings.ScriptStorage_Altering_object__0____1__, _entry.ObjectDesriptiveName, _entry.RepresentativeNoun );
                        break;
                    case ScriptGenerationType.AlterAuthorization:
                    case ScriptGenerationType.AlterAuthorizationPreDrop:
                        text = string.Format( CultureInfo.CurrentCulture, Strings.ScriptStorage_Changing_object_authorization_on__0____1__, _entry.ObjectDesriptiveName, _entry.RepresentativeNoun );
                        break;
                    case ScriptGenerationType.TransferSchema:
                        text = string.Format( CultureInfo.CurrentCulture, Strings.ScriptStorage_Changing_schema_on__0____1__, _entry.ObjectDesriptiveName, _entry.RepresentativeNoun );
                        break;
                    case ScriptGenerationType.Rename:
                        text = string.Format( CultureInfo.CurrentCulture, Strings.ScriptStorage_Renaming__0____1__, _entry.ObjectDesriptiveName, _entry.RepresentativeNoun );
                        break;
                    case ScriptGenerationType.ChangeUserLogin:
                        text = string.Format( CultureInfo.CurrentCulture, Strings.ScriptStorage_Changing_login_for__0____1__, _entry.ObjectDesriptiveName, _entry.RepresentativeNoun );
                        break;
                    case ScriptGenerationType.AddXmlSchemaCollection:
                        text = string.Format( CultureInfo.CurrentCulture, Strings.ScriptStorage_Restoring_XML_Schema_Collection_to__0____1__, _entry.ObjectDesriptiveName, _entry.RepresentativeNoun );
                        break;
                    case ScriptGenerationType.RemoveXmlSchemaCollection:
                        text = string.Format( CultureInfo.CurrentCulture, Strings.ScriptStorage_Removing_XML_Schema_Collection_from__0____1__, _entry.ObjectDesriptiveName, _entry.RepresentativeNoun );
                        break;
                    case ScriptGenerationType.FullTextCatalogRebuild:
                        text = string.Format( CultureInfo.CurrentCulture, Strings.ScriptStorage_Rebuilding__0____1__, _entry.ObjectDesriptiveName, _entry.RepresentativeNoun );
                        break;
                    case ScriptGenerationType.DisableForeignKeysForRestore:
                        text = Strings.ScriptStorage_Disabling_foreign_keys_for_table_data_restore;
                        break;
                    case ScriptGenerationType.EnableForeignKeysForRestore:
                        text = Strings.ScriptStorage_Enabling_foreign_keys_after_table_data_restore;
                        break;
                    case ScriptGenerationType.DisableDmlTriggersForRestore:
                        text = Strings.ScriptStorage_Disabling_DML_triggers_for_table_data_restore;
                        break;
                    case ScriptGenerationType.EnableDmlTriggersForRestore:
                        text = Strings.ScriptStorage_Enabling_DML_triggers_after_table_data_restore;
                        break;
                    case ScriptGenerationType.TableRestore:
                    case ScriptGenerationType.TableRestoreForClrTypeAlter:
                        text = string.Format( CultureInfo.CurrentCulture, Strings.ScriptStorage_Restoring_data_to__0____1__, _entry.ObjectDesriptiveName, _entry.RepresentativeNoun );
                        break;
                    case ScriptGenerationType.TableStore:
                    case ScriptGenerationType.TableStoreForClrTypeAlter:
                        text = string.Format( CultureInfo.CurrentCulture, Strings.ScriptStorage_Storing_data_from__0____1__, _entry.ObjectDesriptiveName, _entry.RepresentativeNoun );
                        break;
                    default:
                        text = string.Empty;
                        break;
                }

                return text;
            }
        }

        [ Localizable( false ) ]
        public string ObjectPresenceCheck {
            get {
                // For Alter and AlterAuthorization the check targets EquivalentObject when it is
                // set and falls back to the entry itself otherwise.
                SysEntry entry = _entry;
                switch( _generationType ) {
                    case ScriptGenerationType.Alter:
                    case ScriptGenerationType.AlterAuthorization:
                        SysEntry temp = _entry != null ? _entry.EquivalentObject : null;
                        if( temp != null ) {
                            entry = temp;
                        }
                        break;
                }

                // With no entry, or with empty presence SQL from the entry, no check is produced
                // at all.
                string identificationSql = entry != null ? entry.GetPresenceCheckSql( _serverVersion ) : string.Empty;

                if( !String.IsNullOrEmpty( identificationSql ) ) {
                    // Create types become "IF NOT EXISTS (…)", and Drop and Alter types become "IF
                    // EXISTS (…)". Any other type gets an empty check even when presence SQL
                    // exists.
                    switch( _generationType ) {
                        case ScriptGenerationType.Create:
                        case ScriptGenerationType.CreatePostRestore:
                            return "IF NOT EXISTS (" + identificationSql + ")";
                        case ScriptGenerationType.Drop:
                        case ScriptGenerationType.DropPostCreate:
                        case ScriptGenerationType.Alter:
                        case ScriptGenerationType.AlterAuthorization:
                            return "IF EXISTS (" + identificationSql + ")";
                    }
                }

                return String.Empty;
            }
        }

        /// <summary>
        /// Gets the server version for which the script was written.
        /// </summary>
        public DatabaseServerVersion ServerVersion {
            get {
                return _serverVersion;
            }
        }

        public DatabaseObjectSubClass ObjectSubClass {
            get {
                // Returning Unknown or an empty string for a missing entry lets callers read these
                // properties without testing Entry first.
                if( _entry == null ) {
                    return DatabaseObjectSubClass.Unknown;
                }
                else {
                    return _entry.ObjectSubClass;
                }
            }
        }

        public string ObjectName {
            get {
                if( _entry == null ) {
                    return String.Empty;
                }
                else {
                    return _entry.ObjectName;
                }
            }
        }

        public string DescriptiveName {
            get {
                if( _entry == null ) {
                    return String.Empty;
                }
                else {
                    return _entry.ObjectDesriptiveName;
                }
            }
        }

        public ScriptGenerationType GenerationType {
            get {
                return _generationType;
            }
        }

        public SysEntry Entry {
            get {
                return _entry;
            }
        }

        public List<ScriptGenerationWarning> Warnings {
            get { return _warnings; }
        }
        #endregion
    }
}
