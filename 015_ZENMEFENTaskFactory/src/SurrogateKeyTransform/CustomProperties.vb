Namespace SurrogateKeyTransform
''' <summary>
''' These string values are the names stored with each component instance, so renaming one leaves
''' existing saved values unread.
''' </summary>
Public Class CustomProperties
    ' Property for the user-selected column
    Public Const PROPERTY_COLUMN_NAME As String = "KeyColumnName"
    ' Property for the user-entered Seed value
    Public Const PROPERTY_KEY_SEED As String = "KeySeed"
    Public Const PROPERTY_KEY_SEED_SOURCE As String = "KeySeedSource"
    ' Property for the user-entered Increment value
    Public Const PROPERTY_KEY_INCREMENT As String = "KeyIncrement"
    Public Const PROPERTY_KEY_INCREMENT_SOURCE As String = "KeyIncrementSource"
    ' Property for the selected Key Mode
    Public Const PROPERTY_KEY_MODE As String = "ExecutionMode"

    ' Properties for the Connection Manager and table
    Public Const PROPERTY_CONNECTION_NAME As String = "StorageConnectionName"
    Public Const PROPERTY_TABLE_NAME As String = "StorageTableName"
    ' Property for the Row Identifier
    Public Const PROPERTY_ROW_IDENTIFIER As String = "RowIdentifier"

    ' Properties for Cycle Mode
    Public Const PROPERTY_MAX_VALUE As String = "MaxValue"
    Public Const PROPERTY_CYCLE_VALUE As String = "CycleValue"
    Public Const PROPERTY_CYCLE_START_VALUE As String = "CycleStartValue"
    Public Const PROPERTY_RESET_SEED_VALUE As String = "ResetSeedValueAfterRun"
    Public Const PROPERTY_USE_CURRENT_VALUE As String = "UseCurrentValueOutput"

    ' Properties for Shared Mode
    Public Const PROPERTY_IS_SHARED As String = "IsShared"
    Public Const PROPERTY_NUMBER_OF_CACHED_VALUES As String = "NumberOfCachedValues"
End Class
End Namespace
