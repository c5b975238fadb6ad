' Holds one column's metadata as plain settable values: name, Integration Services data type,
' length, precision, scale and code page, plus read-only, key and identity flags.
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraEditors.Repository
Imports DIS = Microsoft.SqlServer.Dts.Runtime.Wrapper

Imports Microsoft.SqlServer.Management.Smo
Imports System.Windows.Forms
Imports ZENMEFEN.TaskFactory.Frameworks
Imports ZENMEFEN.TaskFactory.Frameworks.Mapping
Imports ZENMEFEN.TaskFactory.Frameworks.Metadata
#Region " Componente de Metadata "
Public Class ExternalMetadataColumnCopy
    ''' <summary>
    ''' Copies each argument straight into its property with no validation; IsIdentity is not a
    ''' parameter, so it stays False here.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal dataType As DIS.DataType, ByVal length As Integer, ByVal precision As Integer, ByVal scale As Integer, ByVal codePage As Integer, ByVal isReadOnly As Boolean, ByVal isKey As Boolean)
        Me.Name = name
        Me.DataType = dataType
        Me.Length = length
        Me.Precision = precision
        Me.Scale = scale
        Me.CodePage = codePage
        Me.IsReadOnly = isReadOnly
        Me.IsKey = isKey
    End Sub
    ''' <summary>
    ''' Shorter form for columns without flags: IsReadOnly, IsKey and IsIdentity keep their Boolean
    ''' default of False.
    ''' </summary>
    Public Sub New(ByVal name As String, ByVal dataType As DIS.DataType, ByVal length As Integer, ByVal precision As Integer, ByVal scale As Integer, ByVal codePage As Integer)
        Me.Name = name
        Me.DataType = dataType
        Me.Length = length
        Me.Precision = precision
        Me.Scale = scale
        Me.CodePage = codePage
    End Sub
    Public Property Name() As String
    Public Property DataType() As DIS.DataType
    Public Property Length() As Integer
    Public Property Precision() As Integer
    Public Property Scale() As Integer
    Public Property CodePage() As Integer
    Public Property IsReadOnly() As Boolean
    Public Property IsKey() As Boolean
    ''' <summary>
    ''' Neither constructor assigns this flag, so callers must set it after construction when a
    ''' column is an identity.
    ''' </summary>
    Public Property IsIdentity() As Boolean
End Class
#End Region
