Imports System.Collections.Generic
Imports System.Runtime.CompilerServices
Imports ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports System.Globalization.CultureInfo

''' <summary>
''' CreateIndexOnTable takes no table name, so the implementation decides which table it
''' indexes. The comma-separated columns must already exist, so it has to run after CreateTable.
''' SaveToTable takes the table name first and the DataTable second. CreateTable needs a name
''' for every ColumnInfo that has none.
''' </summary>
Public Interface IAdvancedLookupConnectDataLayer
    ''' <summary>
    ''' Saves a datatable to a temporary table in the target SQLServer Compact database.
    ''' </summary>
    ''' <param name="dataTable">The datatable to save to the database table</param>
    ''' <param name="table">The name that will be assigned to the temporary table</param>
    ''' <remarks>This handles all provider specific methods for adding a datatable object to a database table</remarks>
    Sub SaveToTable(ByVal table As String, ByVal dataTable As DataTable)

    ''' <summary>
    ''' Creates a new temporary table in the SQLServer Compact database, the table will contain a column for each of the items within the column infos array
    ''' </summary>
    ''' <param name="table">The name that will be assigned to the temporary table</param>
    ''' <param name="isCaseSensitive">Determines if the table will be created so that string comparisons are case sensitive</param>
    ''' <param name="columnInfos">an array of BasePipelineComponent.ColumnInfo objects where the number of objects in the array will determine the number of columns created on the table</param>
    ''' <remarks>A string value must be specified to be used as the name for columns which have no name specified in the BasePipelineComponent.ColumnInfo</remarks>
    Sub CreateTable(ByVal table As String, ByVal isCaseSensitive As Boolean, ByVal columnInfos() As BasePipelineComponent.ColumnInfo)

    ''' <summary>
    ''' Creates an index on a column, or combination of columns
    ''' </summary>
    ''' <param name="indexColumns">A string value containing a comma separated list of columns to use for the index</param>
    ''' <remarks></remarks>
    Sub CreateIndexOnTable(ByVal indexColumns As String)

End Interface
