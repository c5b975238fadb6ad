' Defines the surrogate key transform's property names as string constants, so each name is
' written once and code refers to the constant rather than retyping the text.
Namespace SurrogateKeyTransform
Public Class CustomProperties

#Region "Constants"

    ''' <summary>
    ''' The quoted text, not the constant's name, is the property name, and several differ:
    ''' PROPERTY_KEY_MODE holds "ExecutionMode", and PROPERTY_RESET_SEED_VALUE holds
    ''' "ResetSeedValueAfterRun".
    ''' </summary>
    Public Const PROPERTY_COLUMN_NAME As String = "KeyColumnName"
    Public Const PROPERTY_KEY_SEED As String = "KeySeed"
    ''' <summary>
    ''' Seed and increment each have a second name with a "Source" suffix, so each pair uses two
    ''' distinct names.
    ''' </summary>
    Public Const PROPERTY_KEY_SEED_SOURCE As String = "KeySeedSource"
    Public Const PROPERTY_KEY_INCREMENT As String = "KeyIncrement"
    Public Const PROPERTY_KEY_INCREMENT_SOURCE As String = "KeyIncrementSource"
    Public Const PROPERTY_KEY_MODE As String = "ExecutionMode"
    Public Const PROPERTY_CONNECTION_NAME As String = "StorageConnectionName"
    Public Const PROPERTY_TABLE_NAME As String = "StorageTableName"
    Public Const PROPERTY_ROW_IDENTIFIER As String = "RowIdentifier"
    Public Const PROPERTY_MAX_VALUE As String = "MaxValue"
    Public Const PROPERTY_CYCLE_VALUE As String = "CycleValue"
    Public Const PROPERTY_CYCLE_START_VALUE As String = "CycleStartValue"
    Public Const PROPERTY_RESET_SEED_VALUE As String = "ResetSeedValueAfterRun"
    Public Const PROPERTY_USE_CURRENT_VALUE As String = "UseCurrentValueOutput"
    Public Const PROPERTY_IS_SHARED As String = "IsShared"
    Public Const PROPERTY_NUMBER_OF_CACHED_VALUES As String = "NumberOfCachedValues"

#End Region

End Class
End Namespace
