''' <summary>
''' Holds a parameter as a value container for the standard IDbDataParameter contract. The
''' constructor uses the declared DbType to decide what the single pPrec argument means.
''' SourceColumn and SourceVersion accept writes but discard them, and IsNullable is fixed at True.
''' </summary>
Public Class ExpCommandParameter
    Implements IDbDataParameter
    Property Size As Integer Implements IDbDataParameter.Size
    Property Precision As Byte Implements IDbDataParameter.Precision
    Property DbType As DbType Implements IDataParameter.DbType
    Property Direction As ParameterDirection Implements IDataParameter.Direction
    ReadOnly Property IsNullable As Boolean Implements IDataParameter.IsNullable
        Get
            Return True
        End Get
    End Property
    Property ParameterName As String Implements IDataParameter.ParameterName
    Property SourceColumn As String Implements IDataParameter.SourceColumn
        Get
            Return Nothing
        End Get
        Set(value As String)
        End Set
    End Property
    ''' <summary>
    ''' Always returns the enum's zero default, and whatever is assigned is discarded.
    ''' </summary>
    Property SourceVersion As DataRowVersion Implements IDataParameter.SourceVersion
        Get
            Return Nothing
        End Get
        Set(value As DataRowVersion)
        End Set
    End Property
    Property Value As Object Implements IDataParameter.Value
    Property Scale As Byte Implements IDbDataParameter.Scale

    Public Sub New(ByVal pName As String, ByVal pDirection As ParameterDirection, ByVal pDataType As DbType, ByVal pPrec As Integer, ByVal pScale As Integer, ByVal pVal As Object)
        Me.ParameterName = pName
        Me.Value = pVal
        Me.Direction = pDirection
        Me.DbType = pDataType

        ' CByte throws an OverflowException for a scale outside 0 to 255, before any size or
        ' precision is set.
        Scale = CByte(pScale)
        ' A string or binary parameter takes pPrec as its length; any other type takes it as precision.
        If DbType = Data.DbType.String OrElse DbType = Data.DbType.AnsiString OrElse DbType = Data.DbType.StringFixedLength OrElse DbType = Data.DbType.AnsiStringFixedLength OrElse DbType = Data.DbType.Binary Then
            Size = pPrec
        Else
            ' The Integer is narrowed to Byte here, so a precision above 255 fails on the
            ' conversion, for example 300.
            Precision = pPrec
        End If

    End Sub
End Class
