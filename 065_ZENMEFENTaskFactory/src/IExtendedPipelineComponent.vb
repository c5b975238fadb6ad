' Services a pipeline component exposes to its helpers: mapping buffer types to managed types,
' firing information events, and the shared database connection, transaction and temp table name.
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports System.Data.Common

Public Interface IExtendedPipelineComponent

    Function BufferTypeToDataRecordType(ByVal type As DataType) As Type

    ''' <summary>
    ''' isLong is ByRef, so the implementation can report a second result alongside the returned
    ''' type.
    ''' </summary>
    Function ConvertBufferDataTypeToFitManaged(ByVal dt As DataType, ByRef isLong As Boolean) As DataType

    ''' <summary>
    ''' fireAgain is ByRef, so the callee can pass a flag back to the caller.
    ''' </summary>
    Sub ComponentFireInformation(informationCode As Integer, subComponent As String, description As String, helpFile As String, helpContext As Integer, ByRef fireAgain As Boolean)

    ReadOnly Property Connection As DbConnection

    ReadOnly Property Transaction As DbTransaction

    ReadOnly Property UsingExternalTransaction As Boolean

    ReadOnly Property TempTableName As String
End Interface
