' Defines three parameter types for the lookup cache. InputParameter names a parameter.
' InputParameterSearch pairs a parameter name with a value. InputParameterCondition links a
' parameter to a column through a compare method. The two cloneable types copy their names but not
' ErrorText.
Namespace AdvancedLookupCacheConnectionManager
    Public Class InputParameter
        Implements IErrorText, ICloneable

        Public Property ParameterName As String
        Public Property ErrorText As String Implements IErrorText.ErrorText

        Public Function Clone() As Object Implements ICloneable.Clone
            Dim o As New InputParameter With {.ParameterName = ParameterName}


            Return o
        End Function
    End Class

    ''' <summary>
    ''' Unlike the other two types, this one has no clone method and no error text.
    ''' </summary>
    Public Class InputParameterSearch
        Public Property ParameterName As String
        Public Property Value As String

    End Class

    Public Class InputParameterCondition
        Implements IErrorText, ICloneable

        Public Property ParameterName As String
        ''' <summary>
        ''' The compare method is kept as free text. Nothing in this type checks it.
        ''' </summary>
        Public Property CompareMethod As String
        Public Property ColumnName As String
        Public Property ErrorText As String Implements IErrorText.ErrorText

        Public Function Clone() As Object Implements ICloneable.Clone
            Dim o As New InputParameterCondition With {.ParameterName = ParameterName, .CompareMethod = CompareMethod, .ColumnName = ColumnName}

            Return o
        End Function
    End Class
End Namespace
