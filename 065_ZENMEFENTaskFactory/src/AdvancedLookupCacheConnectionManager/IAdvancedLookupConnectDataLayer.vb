' Contracts for an error-text holder and a data layer that creates a table from column
' descriptions, indexes it, and saves DataTable contents into it.
Imports System.Data

Namespace AdvancedLookupCacheConnectionManager
Public Interface IErrorText
    Property ErrorText As String
End Interface
End Namespace

Public Interface IAdvancedLookupConnectDataLayer


    Sub SaveToTable(table As String, dataTable As DataTable)

    Sub CreateTable(table As String, isCaseSensitive As Boolean, columnInfos As BasePipelineComponent.ColumnInfo())

    ''' <summary>
    ''' No table name is passed, so the implementer decides which table gets the index.
    ''' </summary>
    Sub CreateIndexOnTable(indexColumns As String)

End Interface
