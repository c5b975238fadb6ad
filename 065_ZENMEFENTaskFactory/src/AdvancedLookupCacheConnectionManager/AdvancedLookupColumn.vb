' Holds the settings for one lookup cache column: its name, index position, data type with length,
' precision, scale and code page, whether it is an input or an output, and an error text slot.
' Clone makes a copy with the same ID. The comparer sorts columns by name.
Namespace AdvancedLookupCacheConnectionManager

    Public Class AdvancedLookupColumn
        Implements IErrorText, ICloneable

        ''' <summary>
        ''' The data type defaults to DT_WSTR, and each new column gets a fresh Guid, so two columns
        ''' built here never share an ID.
        ''' </summary>
        Sub New()
            DataType = Enums.DataTypeEnum.DT_WSTR
            ID = Guid.NewGuid
        End Sub
        Public Property Name As String
        Public Property IndexPosition As Integer
        Public Property DataType As Enums.DataTypeEnum
        Public Property Length As Integer
        Public Property [Precision] As Integer
        Public Property Scale As Integer
        Public Property CodePage As Integer
        Public Property UseAsOutput As Boolean
        Public Property UseAsInput As Boolean
        Public Property ID As Guid
        Public Property ErrorText As String Implements IErrorText.ErrorText
        ''' <summary>
        ''' Copies every property except ErrorText. The copy starts with ErrorText unset.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim o As New AdvancedLookupColumn With {.CodePage = CodePage}
            With o
                .DataType = DataType
                ' The ID is copied rather than regenerated, so the clone keeps the same identity
                ' as its source.
                .ID = ID
                .IndexPosition = IndexPosition
                .Length = Length
                .Name = Name
                .Precision = [Precision]
                .Scale = Scale
                .UseAsInput = UseAsInput
                .UseAsOutput = UseAsOutput
            End With


            Return o
        End Function

    End Class

    Public Class AdvancedLookupColumnNameComparer
        Implements IComparer(Of AdvancedLookupColumn)

        Public Function Compare(x As AdvancedLookupColumn, y As AdvancedLookupColumn) As Integer Implements IComparer(Of AdvancedLookupColumn).Compare
            ' Nothing sorts before any column, and two Nothing values compare as equal.
            If x Is Nothing Then
                If y Is Nothing Then
                    Return 0
                Else
                    Return -1
                End If
            Else
                If y Is Nothing Then
                    Return 1
                Else
                    ' String.CompareTo uses the current culture, so the order can differ between
                    ' machines with different culture settings.
                    Return x.Name.CompareTo(y.Name)
                End If
            End If

        End Function
    End Class
End Namespace
