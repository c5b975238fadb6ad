' Defines the fixed strings and the per-column record that the address parse transform uses. The
' strings are the resource and UI type names, plus the keys under which component and column
' custom properties are stored. OutputColumn pairs a source address column and an action with the
' output column's name, data type, length, code page and ID. The constants are plain string keys,
' so the component and any editor agree on a property only when both use the same constant value.
#Region " Namespaces "
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
#End Region

Namespace AddressParseTransform
    ''' <summary>
    ''' The two column-source strings are the values a ColumnsSource property can be compared
    ''' against. UI_TYPE_NAME is an assembly-qualified type name, so every part of it must match the
    ''' built UI assembly for the type to resolve.
    ''' </summary>
    Public Class Constants
        Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.AddressParseTransform.ico"
        Public Const COLUMN_SOURCE_SINGLE As String = "SingleColumn"
        Public Const COLUMN_SOURCE_MULTIPLE As String = "MultipleColumns"
        Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.AddressParseTransform.UI.AddressParseTransformUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
    End Class

    Public Class CustomProperties
#Region " Constants "
        Public Const PROPERTY_COLUMNS_SOURCE As String = "ColumnsSource"
        Public Const PROPERTY_ADDRESS1_SOURCE As String = "Address1Source"
        Public Const PROPERTY_ADDRESS2_SOURCE As String = "Address2Source"
        ''' <summary>
        ''' Lookups go by the value, not the constant name, so the city and state properties are
        ''' stored as City1Source and State1Source. Changing these values would stop them matching
        ''' properties already saved under the old keys.
        ''' </summary>
        Public Const PROPERTY_CITY_SOURCE As String = "City1Source"
        Public Const PROPERTY_STATE_SOURCE As String = "State1Source"
        Public Const PROPERTY_POSTALCODE_SOURCE As String = "PostalCodeSource"
        Public Const PROPERTY_INCLUDE_HIGHQUALITY As String = "IncludeOnlyHighQualityAddresses"
        Public Const PROPERTY_NON_PARSEABLE_ACTION As String = "NonParseableAction"
        Public Const PROPERTY_OUTPUT_COLUMNS As String = "OutputColumns"
        Public Const PROPERTY_OUTPUT_CASE As String = "OutputCase"
        Public Const PROPERTY_REPLACE_NULL_TEXT As String = "ReplaceNullText"

        Public Const COLUMNPROPERTY_ACTION As String = "Action"
        Public Const COLUMNPROPERTY_ADDRESSCOLUMNNAME As String = "AddressDataColumn"
#End Region

    End Class

    ''' <summary>
    ''' Marked Serializable. Every field is a string, an integer or an enum, so the whole record
    ''' serializes with no extra handling.
    ''' </summary>
    <Serializable()> _
    Public Class OutputColumn
#Region " Variables "
        Private mAddressColumnName As String = String.Empty
        ''' <summary>
        ''' A new instance starts with Add_New_Column, empty names, zero length and code page, and
        ''' ID -1. mColumnDataType has no initializer and stays at the DataType enum's default value
        ''' until it is set.
        ''' </summary>
        Private mAction As Enums.AddressOutputColumnAction = Enums.AddressOutputColumnAction.Add_New_Column
        Private mOutputColumnName As String = String.Empty
        Private mColumnDataType As DataType
        Private mColumnLength As Integer = 0
        Private mCodePage As Integer = 0
        Private mID As Integer = -1
#End Region

#Region " New "
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Arguments are positional and not in field order: length comes before code page, and data
        ''' type after both. For example, New("Addr", action, "Street", 50, 1252, dt, 7) gives
        ''' ColumnLength 50, CodePage 1252 and ID 7, so swapping the two integers silently swaps
        ''' length and code page.
        ''' </summary>
        Public Sub New(ByVal addressColumnName As String, ByVal action As Enums.AddressOutputColumnAction, ByVal outputColumnName As String, ByVal columnLength As Integer, ByVal codePage As Integer, ByVal columnDataType As DataType, ByVal columnID As Integer)
            mAddressColumnName = addressColumnName
            mAction = action
            mOutputColumnName = outputColumnName
            mColumnLength = columnLength
            mCodePage = codePage
            mColumnDataType = columnDataType
            mID = columnID
        End Sub
#End Region

#Region " Properties "

        ''' <summary>
        ''' Each property passes straight through to its field with no validation, so any length,
        ''' code page or ID, including a negative one, is stored as given.
        ''' </summary>
        Public Property ID() As Integer
            Get
                Return mID
            End Get
            Set(ByVal value As Integer)
                mID = value
            End Set
        End Property

        Public Property AddressColumnName() As String
            Get
                Return mAddressColumnName
            End Get

            Set(ByVal value As String)
                mAddressColumnName = value
            End Set
        End Property

        Public Property Action() As Enums.AddressOutputColumnAction
            Get
                Return mAction
            End Get

            Set(ByVal value As Enums.AddressOutputColumnAction)
                mAction = value
            End Set
        End Property

        Public Property OutputColumnName() As String
            Get
                Return mOutputColumnName
            End Get

            Set(ByVal value As String)
                mOutputColumnName = value
            End Set
        End Property
        Public Property ColumnDataType() As DataType

            Get
                Return mColumnDataType
            End Get
            Set(ByVal value As DataType)
                mColumnDataType = value
            End Set
        End Property

        Public Property ColumnLength() As Integer
            Get
                Return mColumnLength
            End Get
            Set(ByVal value As Integer)
                mColumnLength = value
            End Set
        End Property

        Public Property CodePage() As Integer
            Get
                Return mCodePage
            End Get
            Set(ByVal value As Integer)
                mCodePage = value
            End Set
        End Property

#End Region

    End Class
End Namespace
