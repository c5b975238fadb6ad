' Describes one pipeline column, extending ColumnBase with pipeline data held in public fields:
' custom properties, component and lineage IDs, a name and a value. The typed constructors pass
' name, type and size details to ColumnBase.
Imports ZENMEFEN.TaskFactory
Friend Class PipelineColumnInfo
    Inherits ZENMEFEN.TaskFactory.ColumnBase

    Public CustomPropertyCollection As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomPropertyCollection100
    Public ComponentID As Integer
    Public lineageID As Integer
    Public Name As String
    Public value As Object

    ''' <summary>
    ''' Leaves every field at its default, so ComponentID and lineageID are 0 and the other fields
    ''' are Nothing.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' For use when no lineage ID or custom properties are known; lineageID stays 0.
    ''' </summary>
    Public Sub New(ByVal inputName As String, ByVal inputDataType As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType, ByVal inputLength As Integer, ByVal inputCodePage As Integer, ByVal inputScale As Integer, ByVal inputPrecision As Integer)
        MyBase.New(inputName, inputDataType, inputLength, inputCodePage, inputScale, inputPrecision)
    End Sub

    ''' <summary>
    ''' This is the only constructor that sets lineageID and CustomPropertyCollection. No
    ''' constructor sets ComponentID, Name or value.
    ''' </summary>
    Public Sub New(ByVal inputName As String, ByVal inputDataType As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType, ByVal inputLength As Integer, ByVal inputCodePage As Integer, ByVal inputScale As Integer, ByVal inputPrecision As Integer, ByVal inputLineageID As Integer, ByVal inputCustomProperties As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomPropertyCollection100)
        MyBase.New(inputName, inputDataType, inputLength, inputCodePage, inputScale, inputPrecision)
        Me.lineageID = inputLineageID
        Me.CustomPropertyCollection = inputCustomProperties
    End Sub
End Class
