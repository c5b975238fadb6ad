using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.Common;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using GarbeNix.Common.Helper;
using GarbeNix.Common.Wrappers;
using GarbeNix.DataGeneration.DataSources;
using GarbeNix.DataGeneration.Models;
using GarbeNix.DataGeneration.Properties;
using GarbeNix.DataGeneration.Contracts;
using GarbeNix.DataGeneration.Enums;
using GarbeNix.Common.SoftSecure;
using GarbeNix.Common.SoftSecure.Client;
using GarbeNix.DataGeneration.CustomDataTypes;
using GarbeNix.DataGeneration.DefaultDataGenerator.Settings;
using GarbeNix.DataGeneration.EventArguments;
using GarbeNix.DataGeneration.Factories;

namespace GarbeNix.DataGeneration
{
    /// <summary>
    ///  Provides functionality for generating data based on a <see cref="IDataGenerationSolution"/>.
    /// </summary>
    // ReSharper disable once ClassNeverInstantiated.Global
    public sealed class GenerateDataEngine
    {
        #region Fields
        private const string SqlClientProviderInvariantName = "System.Data.SqlClient";
        private readonly IDataGenerationSolution _dataGenerationSolution;
        private int _percentComplete;

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="GenerateDataEngine"/> class.
        /// </summary>
        /// <param name="solution">Data generation solution <see cref="IDataGenerationSolution"/>.</param>
        /// <exception cref="System.ArgumentNullException">Thrown when one or more required arguments are null.</exception>
        public GenerateDataEngine( IDataGenerationSolution solution )
        {
            if ( solution == null )
            {
                throw new ArgumentNullException( "solution" );
            }

            _dataGenerationSolution = solution;
        }

        #endregion

        #region Events

        /// <summary>
        /// Occurs when a error has occurred inside <see cref="GenerateDataEngine"/> object.
        /// </summary>
        public event EventHandler<ErrorEventArgs> Error;

        /// <summary>
        /// Occurs when the service is reporting progress information.
        /// </summary>
        public event EventHandler<DataGenerationProgressEventArgs> ProgressReported;

        #endregion

        #region Methods

        /// <summary>
        /// Generates the data as specified in the Data Generation Solution specified in the constructor of this class object.
        /// </summary>
        public void GenerateData( )
        {
            _percentComplete = 0;

            try
            {
                OnProgressReported( Strings.GenerateDataEngine_GenerateData_License_validation_starting___, ++_percentComplete );
                var validateLicense = ValidateLicense();
                // A null response counts as unlicensed. The progress bar then jumps to 100 so the
                // caller treats the run as finished.
                if ( validateLicense == null || !validateLicense.IsLicenseValid )
                {
                    var message = validateLicense != null ? validateLicense.LicenseMessage : null;
                    OnProgressReported( message ?? Strings.GenerateDataEngine_GenerateData_No_license_for_could_be_found_for_BI_xPress_or_DBA_xPress_, 100 );
                    return;
                }

                OnProgressReported( Strings.GenerateDataEngine_GenerateData_License_validation_complete__Thank_you_, ++_percentComplete );

                OnProgressReported( Strings.GenerateDataEngine_GenerateData_Validating_data_generation_solution_, ++_percentComplete );
                if ( string.IsNullOrWhiteSpace( _dataGenerationSolution.ConnectionString ) )
                {
                    // With an Error subscriber the run just stops. With no subscriber it throws,
                    // and the catch below rethrows it, because there is still no subscriber.
                    if ( !OnError( new ErrorEventArgs( new InvalidOperationException( Strings.The_data_generation_solution_must_have_a_valid_connection_string ) ) ) )
                    {
                        throw new InvalidOperationException( Strings.The_data_generation_solution_must_have_a_valid_connection_string );
                    }

                    return;
                }

                // An empty table list ends the run without raising any error or final progress
                // message.
                if ( ( _dataGenerationSolution.Tables == null ) || ( _dataGenerationSolution.Tables.ToList().Count < 1 ) )
                {
                    return;
                }

                OnProgressReported( Strings.GenerateDataEngine_GenerateData_Validation_completed_, ++_percentComplete );

                var targetDataSource = DataSourceFactory.CreateNewDataSource( DataSourceType.SqlServer );
                var dataGenerationTablesAndAssociatedTree = CreateFlatListOfDataTablesFromRootToLeaves( _dataGenerationSolution );

                // ReSharper disable ConvertClosureToMethodGroup
                foreach ( var truncateDataTable in dataGenerationTablesAndAssociatedTree.Reverse().Where( x => x.Key.IsTruncateData && !x.Key.IsUseExistingData ) )
                {
                    targetDataSource.RemoveData( truncateDataTable.Key.QualifiedTableName, _dataGenerationSolution.ConnectionString );
                }
                // ReSharper restore ConvertClosureToMethodGroup

                // ReSharper disable once ConvertClosureToMethodGroup
                var totalRowsToProcess = dataGenerationTablesAndAssociatedTree.Sum( x => x.Key.IsUseExistingData ? 0 : x.Key.NumberOfRowsToGenerate );
                // This tally counts rows actually inserted, as returned by InsertData, not rows
                // requested. It feeds both the percentage and the final summary message.
                long tallyOfRowsSoFar = 0;

                // Pre-count data generators so we know when to it cross off.
                var dataGeneratorCount = new Dictionary<IDataGenerator, int>();

                // This records the deepest level at which each data generator is used. The loop
                // below uses it to tell when a generator's data is no longer needed. Tables with
                // no generators are skipped here.
                foreach ( var item in dataGenerationTablesAndAssociatedTree )
                {
                    item.Key.IsProcessed = false;
                    if ( item.Key.DataGenerators == null )
                    {
                        continue;
                    }

                    foreach ( var dataGenerator in item.Key.DataGenerators )
                    {
                        if ( dataGeneratorCount.ContainsKey( dataGenerator ) )
                        {
                            if ( item.Value > dataGeneratorCount[dataGenerator] )
                            {
                                dataGeneratorCount[dataGenerator] = item.Value;
                            }
                        }
                        else
                        {
                            dataGeneratorCount.Add( dataGenerator, item.Value );
                        }
                    }
                }

                if ( !string.IsNullOrWhiteSpace( _dataGenerationSolution.PreExecuteSql ) )
                {
                    ExecuteSqlStatement( _dataGenerationSolution.PreExecuteSql, _dataGenerationSolution.ConnectionString );
                }

                foreach ( var item in dataGenerationTablesAndAssociatedTree )
                {
                    if ( !item.Key.IsUseExistingData )
                    {
                        // This call throws on a null generator list, so any table that generates
                        // rows must have a non-null DataGenerators collection.
                        LoadAndPopulateExternalDataSources( item.Key.DataGenerators.ToList() );
                        PopulateDataTable( item.Key, targetDataSource, _dataGenerationSolution.ConnectionString, totalRowsToProcess, ref tallyOfRowsSoFar );
                    }

                    item.Key.IsProcessed = true;
                    // This loop runs even for tables that reuse existing data, so a null
                    // DataGenerators list is treated as empty here.
                    foreach ( var externalDataSource in item.Key.DataGenerators ?? Enumerable.Empty<IDataGenerator>() )
                    {
                        // This is the last table that uses this data generator so release its data
                        if ( !dataGeneratorCount.ContainsKey( externalDataSource ) || ( dataGeneratorCount[externalDataSource] > item.Value ) )
                        {
                            continue;
                        }

                        if ( !dataGenerationTablesAndAssociatedTree.Any( x => x.Value == item.Value && !x.Key.IsProcessed && ( x.Key.DataGenerators != null ) && x.Key.DataGenerators.Contains( externalDataSource ) ) )
                        {
                            dataGeneratorCount.Remove( externalDataSource );
                            externalDataSource.ClearData();
                        }
                    }
                }

                if ( !string.IsNullOrWhiteSpace( _dataGenerationSolution.PostExecuteSql ) )
                {
                    ExecuteSqlStatement( _dataGenerationSolution.PostExecuteSql, _dataGenerationSolution.ConnectionString );
                }

                // 100%.
                _percentComplete = 100;

                // The plural suffix is dropped only when exactly one row was inserted, so zero
                // reads as a plural.
                OnProgressReported( string.Format( CultureInfo.CurrentCulture, Strings.DataGenerationCompletedGenerated999RowSSS, tallyOfRowsSoFar.ToString( "N0", CultureInfo.CurrentCulture ), ( tallyOfRowsSoFar == 1 ) ? string.Empty : Strings.PluralS ), _percentComplete );
            }
            catch ( Exception ex )
            {
                // When an Error handler is attached, the exception is handed to it and is not
                // rethrown. Only when no handler is attached does it reach the caller.
                if ( !OnError( new ErrorEventArgs( ex ) ) )
                {
                    throw;
                }
            }
            finally
            {
                // External data sources are always released, whether the run succeeds, fails, or
                // returns early.
                if ( _dataGenerationSolution != null && _dataGenerationSolution.DataSources != null )
                {
                    _dataGenerationSolution.DataSources.Each( x => x.ClearData() );
                }
            }
        }

        /// <summary>
        /// Validates that the Data Generation Solution passed into the constructor is an acceptable solution; returns the prompt to be displayed to the user indicating the automatically fixed problems, etc.
        /// </summary>
        /// <returns>Returns a message for the user to know what exactly was modified in the solution to make it acceptable.</returns>
        /// <exception cref="InvalidOperationException">Thrown when a required operation fails.</exception>
        public string ValidateDataGenerationSolution( )
        {
            if ( _dataGenerationSolution == null )
            {
                throw new InvalidOperationException( "The data generation solution must be assigned." );
            }

            if ( _dataGenerationSolution.Tables == null )
            {
                return null;
            }

            // Only columns whose type is unsupported, that are not nullable, and that have no
            // default can never receive a value, so they block generation. This check runs before
            // the output check below, so only the first kind of problem found is reported.
            var badColumns = _dataGenerationSolution.Tables.Where( x => !x.IsUseExistingData ).SelectMany( x => x.Columns.Where( c => !c.IsSupportedDataType && !c.IsNullable && null == c.DefaultValue ) ).ToList();
            if ( badColumns.Any() )
            {
                var message = string.Empty;
                foreach ( var badColumn in badColumns )
                {
                    // Each name is prefixed with ", ", so the list starts with a comma. The comma
                    // and spaces are trimmed off on the next line.
                    message = string.Format( CultureInfo.CurrentCulture, "{0}, {1} - {2}", message, badColumn.ParentTable != null ? badColumn.ParentTable.QualifiedTableName : string.Empty, badColumn.Name );
                }
                message = message.Trim().Trim( new[] { ',' } ).Trim();

                return string.Format( CultureInfo.CurrentCulture, Strings.GenerateDataEngine_ValidateDataGenerationSolution_The_following_column_s__are_not_supported_because_their_data_types_are_not_supported__are_non_nullable__and_don_t_specify_default_values___0__, message );
            }

            var columnsNeedingDataGenerators = _dataGenerationSolution.Tables.Where( x => !x.IsUseExistingData ).SelectMany( x => x.Columns.Where( c => c.IsIncludedInDataGeneration && c.DataGeneratorOutput == null ) ).ToList();
            if ( columnsNeedingDataGenerators.Any() )
            {
                var message = string.Empty;
                foreach ( var column in columnsNeedingDataGenerators )
                {
                    message = string.Format( CultureInfo.CurrentCulture, "{0}, {1} - {2}", message, column.ParentTable != null ? column.ParentTable.QualifiedTableName : string.Empty, column.Name );
                }
                message = message.Trim().Trim( new[] { ',' } ).Trim();

                return string.Format( CultureInfo.CurrentCulture, Strings.GenerateDataEngine_ValidateDataGenerationSolution_The_following_columns_need_to_be_assigned_an_output_before_continuing___0__, message );
            }

            return null;
        }

        /// <summary>
        /// Adds the given <paramref name="table"/> to the <paramref name="orderedTables"/> with the appropriate dependency order.
        /// </summary>
        /// <param name="table">Table to add in dependency order.</param>
        /// <param name="orderedTables">List of tables currently in dependency order; <paramref name="table"/> will be added to this list if not already present in the proper place.</param>
        /// <param name="leafLevel">Leaf level to use for this <paramref name="table"/> if the level can't be deducted by the dependencies load order; should always sent as two (2) initially as one (1) is already taken by root level tables during the first call.</param>
        private static void AddToListInDependencyOrder( IDataGenerationTable table, IList<KeyValuePair<IDataGenerationTable, int>> orderedTables, int leafLevel )
        {
            // ReSharper disable once AssignNullToNotNullAttribute
            if ( table.ForeignKeys != null )
            {
                foreach ( var parentTable in from foreignKey in table.ForeignKeys where ( foreignKey != null ) && ( foreignKey.ParentColumn != null ) select foreignKey.ParentColumn.ParentTable into parentTable where ( parentTable != null ) && ( !ReferenceEquals( table, parentTable ) ) select parentTable )
                {
                    // Passes the current level and then bumps it, so each later parent of this
                    // table is recursed with a deeper level than the one before it.
                    AddToListInDependencyOrder( parentTable, orderedTables, leafLevel++ );
                }
            }

            // A result below zero means neither this table nor any ancestor is in the list, so
            // nothing is inserted. The duplicate check compares the table only, so a table already
            // in the list at any level is not added again.
            var index = GetGreatestParentIndex( table, orderedTables );
            var thisTableKVP = new KeyValuePair<IDataGenerationTable, int>( table, leafLevel );
            if ( index < 0 || orderedTables.Any( x => object.Equals( x.Key, table ) ) )
            {
                return;
            }

            // The table goes right after its lowest-placed parent. For example, if its parents sit
            // at indexes 0 and 3, it is inserted at index 4, or appended when index 3 is the last
            // entry.
            var nextIndex = index + 1;
            if ( nextIndex >= orderedTables.Count )
            {
                orderedTables.Add( thisTableKVP );
            }
            else
            {
                orderedTables.Insert( nextIndex, thisTableKVP );
            }
        }

        /// <summary>
        /// Creates a flat list of data tables from root to leaves.
        /// </summary>
        /// <param name="dataGenerationSolution">Data generation solution whose tables will be used to generate the list. The root tables will be first and each subsequent level will flow down from left to right on the UI but in the list will be in a root, level one leaf, level two leaf type scenario.</param>
        /// <returns>Returns a flat list of data tables from root to leaves.</returns>
        private static IList<KeyValuePair<IDataGenerationTable, int>> CreateFlatListOfDataTablesFromRootToLeaves( IDataGenerationSolution dataGenerationSolution )
        {
            // The currently available Data Generation Tables; tables will be removed as processed.
            var dataGenerationTables = new List<IDataGenerationTable>( dataGenerationSolution.Tables );

            // Start with the tables that have no foreign keys to other tables in the solution.
            var orderedDataGenerationTables = dataGenerationTables.Where( x => ( x.ForeignKeys == null ) || ( !x.ForeignKeys.Any( fk => ( fk != null ) && ( fk.ParentColumn != null ) && ( fk.ParentColumn.ParentTable != null ) && !ReferenceEquals( fk.ParentColumn.ParentTable, x ) && dataGenerationTables.Contains( fk.ParentColumn.ParentTable ) ) ) ).OrderBy( x => x.QualifiedTableName ).ToList();

            // These roots are the first level.
            var orderedTablesWithLevels = orderedDataGenerationTables.Select( dataGenerationTable => new KeyValuePair<IDataGenerationTable, int>( dataGenerationTable, 1 ) ).ToList();

            // remove roots from list of future processing.
            dataGenerationTables.RemoveAll( orderedDataGenerationTables.Contains );
            // This list is not used again after this point.
            orderedDataGenerationTables.Clear();

            // Process remaining tables.
            while ( dataGenerationTables.Count > 0 )
            {
                // Ordering starts every remaining table at level 2 because the roots already hold
                // level 1.
                AddToListInDependencyOrder( dataGenerationTables[0], orderedTablesWithLevels, 2 );
                dataGenerationTables.Remove( dataGenerationTables[0] );
            }

            return orderedTablesWithLevels;
        }

        /// <returns>Returns a generated data row based on the specified <paramref name="generatedData"/> and <paramref name="dataGenerationTable"/>.</returns>
        [NotNull]
        private static DataRow GenerateDataRow( DataTable generatedData, IDataGenerationTable dataGenerationTable )
        {
            var row = generatedData.NewRow();
            var includedColumns = dataGenerationTable.Columns.Where( x => x.IsIncludedInDataGeneration ).ToList();

            includedColumns.ForEach( x => AssignColumnValues( x, row ) );
            // Generators are reset only after every column in the row has been filled. That way,
            // several columns that share one generator all read the same generated row.
            includedColumns.ForEach( x => x.DataGenerator.ResetIsRowGenerated() );

            return row;
        }

        /// <summary>
        /// Assigns the column values.
        /// </summary>
        /// <param name="dataGenerationColumn">UI column that maps to <paramref name="row"/> for storage of generated data value.</param>
        /// <param name="row">Data row whose column will be assigned the generated value.</param>
        private static void AssignColumnValues( IDataGenerationColumn dataGenerationColumn, DataRow row )
        {

            // A generator shared by several columns advances only once per row. Later columns
            // reuse the row it already produced.
            if ( !dataGenerationColumn.DataGenerator.IsRowGenerated )
            {
                dataGenerationColumn.DataGenerator.GenerateNextRow();
            }
            if ( null == dataGenerationColumn.DataGeneratorOutput ) // Then we're assigning it a value in the foreign column assignment routine.
            {
                row[dataGenerationColumn.Name] = DBNull.Value;
                return;
            }

            var dataGeneratorOutput = dataGenerationColumn.DataGeneratorOutput;
            var internalValue = dataGeneratorOutput.GetGeneratedValue();
            // Formatting below applies only to numeric columns with a precision. Anything else
            // keeps the generated value as-is, with null stored as DBNull.
            if ( ( dataGeneratorOutput.Settings == null ) || ( dataGenerationColumn.NumericPrecision < 1 ) )
            {
                row[dataGenerationColumn.Name] = internalValue ?? DBNull.Value;
                return;
            }

            string format;
            if ( dataGenerationColumn.NumericScale > 0 )
            {
                // When precision equals scale there are no integer digits. For example, precision
                // 3 with scale 3 gives a format of a separator followed by "###". Precision 5 with
                // scale 2 gives "###", the separator, then "##".
                if ( dataGenerationColumn.NumericPrecision == dataGenerationColumn.NumericScale )
                {
                    // The invariant separator is used because the value below is formatted with
                    // the invariant culture.
                    format = "." + new string( '#', dataGenerationColumn.NumericScale );
                }
                else
                {
                    format = new string( '#', dataGenerationColumn.NumericPrecision - dataGenerationColumn.NumericScale ) + "." + new string( '#', dataGenerationColumn.NumericScale );
                }
            }
            else
            {
                format = "0";
            }

            // ReSharper disable once PossibleNullReferenceException
            if ( dataGeneratorOutput.Settings is NullableDecimalSettings )
            {
                // ReSharper disable once PossibleNullReferenceException
                var data = (decimal?)internalValue;
                if ( data != null )
                {
                    // Zero is written out explicitly, in "0.00" style or as "0". This
                    // is because "#" placeholders print nothing for a zero value.
                    var val = data.Value == decimal.Zero ? format.Replace( '#', '0' ) : data.Value.ToString( format, CultureInfo.InvariantCulture );
                    // If the format still produces an empty string, the zero-filled pattern is
                    // stored instead.
                    if ( val.Length < 1 )
                    {
                        val = format.Replace( '#', '0' );
                    }
                    row[dataGenerationColumn.Name] = val;
                }
                else
                {
                    row[dataGenerationColumn.Name] = DBNull.Value;
                }
            }
                // ReSharper disable once PossibleNullReferenceException
            else if ( dataGeneratorOutput.Settings is DecimalSettings )
            {
                // A null generated value is stored as zero for non-nullable decimal settings.
                var data = internalValue == null ? decimal.Zero : (decimal)internalValue;
                var val = data == decimal.Zero ? format.Replace( '#', '0' ) : data.ToString( format, CultureInfo.InvariantCulture );
                if ( val.Length < 1 )
                {
                    val = format.Replace( '#', '0' );
                }
                row[dataGenerationColumn.Name] = val;
            }
                // ReSharper disable once PossibleNullReferenceException
            else if ( dataGeneratorOutput.Settings is NullableDoubleSettings )
            {
                var data = (double?)internalValue;
                if ( data != null )
                {
                    // Values within Epsilon of zero are treated as zero, so they get the
                    // zero-filled pattern rather than an empty string.
                    var val = Math.Abs( data.Value ) < Double.Epsilon ? format.Replace( '#', '0' ) : data.Value.ToString( format, CultureInfo.InvariantCulture );
                    if ( val.Length < 1 )
                    {
                        val = format.Replace( '#', '0' );
                    }
                    row[dataGenerationColumn.Name] = val;
                }
                else
                {
                    row[dataGenerationColumn.Name] = DBNull.Value;
                }
            }
                // ReSharper disable once PossibleNullReferenceException
            else if ( dataGeneratorOutput.Settings is DoubleSettings )
            {
                var data = internalValue == null ? 0.0 : (double)internalValue;
                var val = Math.Abs( data ) < Double.Epsilon ? format.Replace( '#', '0' ) : data.ToString( format, CultureInfo.InvariantCulture );
                if ( val.Length < 1 )
                {
                    val = format.Replace( '#', '0' );
                }
                row[dataGenerationColumn.Name] = val;
            }
                // ReSharper disable once PossibleNullReferenceException
            else if ( dataGeneratorOutput.Settings is NullableFloatSettings )
            {
                var data = (float?)internalValue;
                if ( data != null )
                {
                    var val = Math.Abs( data.Value ) < Single.Epsilon ? format.Replace( '#', '0' ) : data.Value.ToString( format, CultureInfo.InvariantCulture );
                    if ( val.Length < 1 )
                    {
                        val = format.Replace( '#', '0' );
                    }
                    row[dataGenerationColumn.Name] = val;
                }
                else
                {
                    row[dataGenerationColumn.Name] = DBNull.Value;
                }
            }
                // ReSharper disable once PossibleNullReferenceException
            else if ( dataGeneratorOutput.Settings is FloatSettings )
            {
                var data = internalValue == null ? 0.0f : (float)internalValue;
                var val = Math.Abs( data ) < Single.Epsilon ? format.Replace( '#', '0' ) : data.ToString( format, CultureInfo.InvariantCulture );
                if ( val.Length < 1 )
                {
                    val = format.Replace( '#', '0' );
                }
                row[dataGenerationColumn.Name] = val;
            }
            else
            {
                row[dataGenerationColumn.Name] = dataGenerationColumn.DataGeneratorOutput.GetGeneratedValue() ?? DBNull.Value;
            }
        }

        /// <summary>
        /// Gets the greatest parent index based on the table's complete list of ordered tables.
        /// </summary>
        /// <param name="child">Child whose greatest parent is desired.</param>
        /// <param name="orderedTables">List of tables in dependency order.</param>
        /// <returns>Returns the greatest parent index based on the table's complete list of ordered tables.</returns>
        /// <exception cref="ArgumentNullException">Thrown when one or more required arguments are null.</exception>
        private static int GetGreatestParentIndex( IDataGenerationTable child, IList<KeyValuePair<IDataGenerationTable, int>> orderedTables )
        {
            if ( child == null )
            {
                throw new ArgumentNullException( "child" );
            }
            if ( orderedTables == null )
            {
                throw new ArgumentNullException( "orderedTables" );
            }

            var existing = orderedTables.FirstOrDefault( x => object.Equals( x.Key, child ) );
            var thisIndex = orderedTables.IndexOf( existing );

            if ( child.ForeignKeys == null )
            {
                return thisIndex;
            }

            // The result is the highest list index among the table's ancestors and the table
            // itself, or -1 when none of them are in the list yet. Self-references are skipped so
            // a table that points to itself does not recurse forever.
            return ( from foreignKey in child.ForeignKeys select foreignKey == null || foreignKey.ParentColumn == null ? null : foreignKey.ParentColumn.ParentTable into parentTable where ( parentTable != null ) && ( !ReferenceEquals( parentTable, child ) ) select GetGreatestParentIndex( parentTable, orderedTables ) ).Concat( new[] { thisIndex } ).Max();
        }

        /// <summary>
        /// Executes the SQL Statement using the provided connection string.
        /// </summary>
        /// <param name="sqlStatement">Statement to execute.</param>
        /// <param name="connectionString">Connection string to use to affect the database.</param>
        /// <exception cref="ArgumentNullException">Thrown when one or more required arguments are null.</exception>
        /// <exception cref="InvalidOperationException">Thrown when a required operation fails.</exception>
        [SuppressMessage( "Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "SqlClient", Justification = "Is valid." )]
        [SuppressMessage( "Microsoft.Security", "CA2100:Review SQL queries for security vulnerabilities", Justification = "The point of this is to allow user to execute SQL statements directly." )]
        private static void ExecuteSqlStatement( string sqlStatement, string connectionString )
        {
            // Both blank and null input are rejected with ArgumentNullException.
            if ( string.IsNullOrWhiteSpace( sqlStatement ) )
            {
                throw new ArgumentNullException( "sqlStatement" );
            }
            if ( string.IsNullOrWhiteSpace( connectionString ) )
            {
                throw new ArgumentNullException( "connectionString" );
            }

            // A new connection is opened for each statement and disposed in the finally block,
            // even if opening the connection or running the statement fails.
            var dbProviderFactory = DbProviderFactories.GetFactory( SqlClientProviderInvariantName );
            DbConnection dbConnection = null;
            try
            {
                dbConnection = dbProviderFactory.CreateConnection();
                if ( dbConnection == null )
                {
                    throw new InvalidOperationException( string.Format( CultureInfo.CurrentCulture, Strings.GenerateDataEngine_ExecuteSqlStatement_Failed_to_create_DbConnection_using_provider___0___, SqlClientProviderInvariantName ) );
                }

                dbConnection.ConnectionString = connectionString;

                using ( var dbCommand = dbProviderFactory.CreateCommand() )
                {
                    if ( dbCommand == null )
                    {
                        throw new InvalidOperationException( string.Format( CultureInfo.CurrentCulture, Strings.GenerateDataEngine_ExecuteSqlStatement_Failed_to_create_DbCommand_using_provider___0___, SqlClientProviderInvariantName ) );
                    }

                    dbCommand.Connection = dbConnection;
                    dbCommand.CommandType = CommandType.Text;
                    dbCommand.CommandText = sqlStatement;

                    // ReSharper disable once PossibleNullReferenceException
                    dbCommand.Connection.Open();
                    dbCommand.ExecuteNonQuery();
                }
            }
            finally
            {
                if ( dbConnection != null )
                {
                    dbConnection.Dispose();
                }
            }
        }

        /// <summary>
        /// Loads external data sources and generates the requested data (generates the data when loaded/modified).
        /// </summary>
        /// <param name="externalDataSources">External data sources to load and generate the requested data.</param>
        /// <exception cref="ArgumentNullException">Thrown when one or more required arguments are null.</exception>
        private static void LoadAndPopulateExternalDataSources( IEnumerable<IDataGenerator> externalDataSources )
        {
            if ( externalDataSources == null )
            {
                throw new ArgumentNullException( "externalDataSources" );
            }

            foreach ( var dataSource in externalDataSources )
            {
                dataSource.Execute();
            }
        }

        /// <summary>
        /// Handles the <see cref="Error" /> event.
        /// </summary>
        /// <param name="e">Arguments for event.</param>
        /// <returns>Returns true if someone else handled this situation, false otherwise.</returns>
        private bool OnError( ErrorEventArgs e )
        {
            // The handler is copied to a local so a subscriber removed between the check and the
            // call cannot cause a null reference.
            var handler = Error;

            if ( handler != null )
            {
                handler( this, e );

                return true;
            }

            return false;
        }

        /// <summary>
        /// Handles the <see cref="ProgressReported" /> event.
        /// </summary>
        /// <param name="message">Detailed message explaining the phase of process the progress item concerns.</param>
        /// <param name="percentComplete">Percent completion of the data generation process.</param>
        private void OnProgressReported( string message, int percentComplete )
        {
            ProgressReported.Raise( this, new DataGenerationProgressEventArgs( message, percentComplete ) );
        }

        /// <summary>
        /// Populates the data table with generated data.
        /// </summary>
        /// <param name="dataGenerationTable">UI table that maps to the <paramref name="targetDataSource"/> table.</param>
        /// <param name="targetDataSource">Data source that places the generated data in it.</param>
        /// <param name="connectionString">Connection string to use to establish connection for bulk copy.</param>
        /// <param name="totalRowsToProcess">Total number of rows to process across all tables.</param>
        /// <param name="tallyOfRowsSoFar">Total number of rows processed so far.</param>
        /// <exception cref="ArgumentNullException">Thrown when one or more required arguments are null.</exception>
        private void PopulateDataTable( IDataGenerationTable dataGenerationTable, DataSourceBase targetDataSource, string connectionString, long totalRowsToProcess, ref long tallyOfRowsSoFar )
        {
            if ( dataGenerationTable == null )
            {
                throw new ArgumentNullException( "dataGenerationTable" );
            }

            if ( dataGenerationTable.IsUseExistingData || ( dataGenerationTable.Columns == null ) || ( dataGenerationTable.Columns.Count < 1 ) )
            { // Then we don't need to generate any data for this table, because we're going to use existing table data.
                return;
            }

            var totalRowsInsertedSoFar = 0L;
            var totalTableGenerationStart = DateTime.Now;

            if ( !dataGenerationTable.Columns.Any( x => x.IsIncludedInDataGeneration ) )
            {
                OnProgressReported( string.Format( CultureInfo.CurrentCulture, Strings.GenerateDataEngine_PopulateDataTable_There_weren_t_any_columns_included_in_the_table__0___therefore_no_data_will_be_generated_for_it_, dataGenerationTable.QualifiedTableName ), _percentComplete );
            }
            else
            {
                if ( dataGenerationTable.UsePredictableDataGeneration )
                {
                    // Seeds are applied once per table to each distinct generator. Each shared
                    // generator is seeded only one time, which makes the output repeatable.
                    dataGenerationTable.Columns.Select( x => x.DataGenerator ).Where( x => x != null ).Distinct().Each( x => x.ApplySeed( dataGenerationTable.Seed ) );
                }

                using ( var generatedData = new DataTable( dataGenerationTable.QualifiedTableName ) )
                {
                    // The invariant locale keeps value conversion in the DataTable independent of
                    // the user's culture.
                    generatedData.Locale = CultureInfo.InvariantCulture;

                    // This allows us to link up the table schema with our data table schema (well not the extended properties but the basic structure).
                    foreach ( var dataGenerationColumn in dataGenerationTable.Columns.Where( x => x.IsIncludedInDataGeneration ).OrderBy( x => x.OrdinalPosition ) )
                    {
                        // Nullable value types are stored under their underlying type with nulls
                        // allowed, since a DataColumn cannot hold a Nullable type.
                        if ( !dataGenerationColumn.InternalDataType.IsClass && dataGenerationColumn.InternalDataType.IsGenericType )
                        {
                            // ReSharper disable once PossibleNullReferenceException
                            var genericArguments = dataGenerationColumn.InternalDataType.GetGenericArguments();
                            if ( !genericArguments.Any() )
                            {
                                throw new ArgumentException( "The generic arguments must not be NULL." );
                            }

                            var type = genericArguments.First();
                            var dataColumn = new DataColumn( dataGenerationColumn.Name, type )
                            {
                                AllowDBNull = true
                            };
                            generatedData.Columns.Add( dataColumn );
                        }
                        else
                        {
                            DataColumn dataColumn;
                            // AsciiString and AsciiChar are mapped to string and char so the
                            // DataTable can hold them. The string column keeps the column's
                            // maximum length.
                            if ( dataGenerationColumn.InternalDataType == typeof( AsciiString ) )
                            {
                                dataColumn = new DataColumn( dataGenerationColumn.Name, typeof( String ) )
                                {
                                    MaxLength = dataGenerationColumn.CharacterMaxLength
                                };
                            }
                            else if ( dataGenerationColumn.InternalDataType == typeof( AsciiChar ) )
                            {
                                dataColumn = new DataColumn( dataGenerationColumn.Name, typeof( Char ) );
                            }
                            else
                            {
                                dataColumn = new DataColumn( dataGenerationColumn.Name, dataGenerationColumn.InternalDataType );
                            }
                            generatedData.Columns.Add( dataColumn );
                        }
                    }

                    OnProgressReported( string.Format( CultureInfo.CurrentCulture, Strings.GenerateDataEngine_PopulateDataTable_Generating_data_for__0__, dataGenerationTable.QualifiedTableName ), _percentComplete );

                    // The target source is told to use bulk copy whenever an identity column is
                    // included in the generated data.
                    var doingDbBulkCopy = dataGenerationTable.Columns.Any( x => ( x.CanIncludeInDataGeneration ) && ( x.IsIncludedInDataGeneration ) && ( x.IsIdentity ) );
                    for ( var i = 0L; i < dataGenerationTable.NumberOfRowsToGenerate; i++ )
                    {
                        var row = GenerateDataRow( generatedData, dataGenerationTable );

                        generatedData.Rows.Add( row );

                        // Rows are sent when the buffer reaches exactly BatchSize. If BatchSize is
                        // zero or less, this never matches, and every row waits for the final
                        // flush below.
                        if ( generatedData.Rows.Count != dataGenerationTable.BatchSize )
                        {
                            continue;
                        }

                        var rowsInserted = targetDataSource.InsertData( generatedData, connectionString, doingDbBulkCopy );
                        totalRowsInsertedSoFar += rowsInserted;
                        tallyOfRowsSoFar += rowsInserted;
                        // The buffer is cleared after each insert so memory stays bounded by the
                        // batch size.
                        generatedData.Rows.Clear();

                        _percentComplete = ReportTableLoadProgress( totalRowsToProcess, tallyOfRowsSoFar, totalRowsInsertedSoFar, dataGenerationTable.QualifiedTableName );
                    }

                    // Complete any stragglers.
                    if ( generatedData.Rows.Count > 0 )
                    {
                        var rowsInserted = targetDataSource.InsertData( generatedData, connectionString, doingDbBulkCopy );
                        totalRowsInsertedSoFar += rowsInserted;
                        tallyOfRowsSoFar += rowsInserted;
                        generatedData.Rows.Clear();

                        _percentComplete = ReportTableLoadProgress( totalRowsToProcess, tallyOfRowsSoFar, totalRowsInsertedSoFar, dataGenerationTable.QualifiedTableName );
                    }
                }
            }

            // Generated values are dropped after each table. External data is kept until its last
            // consuming table.
            dataGenerationTable.DataGenerators.Each( x => x.ClearGeneratedValues() );

            var totalTableGenerationDuration = DateTime.Now - totalTableGenerationStart;
            OnProgressReported( string.Format( CultureInfo.CurrentCulture, Strings.GenerateDataEngine_PopulateDataTable_Done_generating_data_for__0_____1__, dataGenerationTable.QualifiedTableName, totalTableGenerationDuration.ToString( "g", CultureInfo.CurrentCulture ) ), _percentComplete );
        }

        /// <summary>
        /// Figures out the percent completion, raises event and returns it.
        /// </summary>
        /// <param name="totalRowsToProcess">Total rows across all tables to process.</param>
        /// <param name="tallyOfRowsSoFar">Total rows across all tables processed so far.</param>
        /// <param name="rowsInsertedForThisTable">Rows inserted so far for <paramref name="tableName"/>.</param>
        /// <param name="tableName">Name of table that rows were inserted for.</param>
        /// <returns>Returns an integer percent completion given the specified arguments.</returns>
        private int ReportTableLoadProgress( long totalRowsToProcess, long tallyOfRowsSoFar, long rowsInsertedForThisTable, string tableName )
        {
            // ReSharper disable PossibleLossOfFraction
            var percentComplete = (int)( ( totalRowsToProcess > 0 ? (double)tallyOfRowsSoFar / totalRowsToProcess : 0.0 ) * 100 );
            // ReSharper restore PossibleLossOfFraction
            OnProgressReported( string.Format( CultureInfo.CurrentCulture,
                                               Strings.GenerateDataEngine_ReportTableLoadProgress_Inserted__0__row_1__into__2__table_,
                                               rowsInsertedForThisTable.ToString( "N0", CultureInfo.CurrentCulture ),
                                               ( rowsInsertedForThisTable == 1 ) ? string.Empty : Strings.PluralS,
                                               tableName ),
                                percentComplete );
            return percentComplete;
        }

        /// <summary>
        /// Validates that the license is acceptable for this operation.
        /// </summary>
        /// <returns>Returns the result of the license validation.</returns>
        private static DataGenerationLicenseValidationResponse ValidateLicense()
        {
            ClientLicenseManager.CreateInstance( new GarbeNixSoftSecureConstants() );
            // ReSharper disable PossibleNullReferenceException
            var releaseDate = new DateTime( 636352982757476746, DateTimeKind.Utc );
            // Passed to the licence manager together with the release date as the trial window.
            var trialExpirationThreshold = TimeSpan.FromDays( 14 );
            var version = new FileVersion( typeof( GenerateDataEngine ).Assembly.GetName().Version.ToString() );
            var dataGenerationLicense = ClientLicenseManager.Instance.GetLicense( "BIX", version, releaseDate, trialExpirationThreshold );
            var validationResponse = new DataGenerationLicenseValidationResponse { IsLicenseValid = false, IsTrial = false, LicenseMessage = "License has not been loaded." };

            if ( ( null == dataGenerationLicense ) || ( null == dataGenerationLicense.AppLicense ) )
            {
                validationResponse.IsLicenseValid = validationResponse.IsTrial = false;
                validationResponse.LicenseMessage = "No license for could be found for BI xPress PRO Edition.";

                return validationResponse;
            }

            validationResponse.IsTrial = dataGenerationLicense.IsTrial;
            // A trial licence is always accepted. A full licence must have data generation enabled
            // as a feature.
            validationResponse.IsLicenseValid = dataGenerationLicense.IsTrial || dataGenerationLicense.GetBoolFeatureValue( "IsDataGenerationEnabled", false, true );
            // ReSharper restore PossibleNullReferenceException
            if ( !validationResponse.IsLicenseValid )
            {
                // IsTrial is cleared on failure, so callers never see a rejected response marked
                // as a trial.
                validationResponse.IsTrial = false;
                validationResponse.LicenseMessage = "Data Generation currently isn't licensed.  Please contact GarbeNix Support for more information regarding licensing of BI xPress or DBA xPress.";

                return validationResponse;
            }

            validationResponse.LicenseMessage = "Data Generation is properly licensed.  Thank you.";

            return validationResponse;
        }

        #endregion
    }
}
