''' <summary>
''' Holds help-text records: a base with a name and description, a function record adding syntax,
''' return value, parameters, examples and related entries, and a parameter record adding type,
''' optionality and default text. GetMemo turns a function record into bold-tagged text. Fields are
''' public and set by callers, and the parameterless constructors leave them Nothing.
''' </summary>
Friend Class InfoBase
    Public Name As String
    Public Desc As String

    Public Sub New(ByVal name As String, ByVal desc As String)
        Me.Name = name
        Me.Desc = desc
    End Sub

    Public Sub New()

    End Sub
End Class


Friend Class FunctionInfo
    Inherits InfoBase

    Public Syntax As String
    Public ReturnVal As String
    Public Parameters As List(Of FunctionParaInfo)
    Public SpeedRankInfo As InfoBase

    Public Examples As List(Of InfoBase)
    Public SeeAlso As List(Of FunctionInfo)
    Public OtherInfo As List(Of FunctionInfo)

    Public Sub New(ByVal name As String, ByVal desc As String)
        MyBase.New(name, desc)
    End Sub

    Public Sub New()
    End Sub

    Public Function GetMemo() As String
        ' With no parameter list the whole memo is empty, even when a description and examples are
        ' set.
        If Parameters Is Nothing Then
            Return ""
        End If

        Dim paraStr As String = ""
        For Each para As FunctionParaInfo In Parameters
            ' Each parameter becomes one tab-indented line, e.g. tab + "<b>x</b>: count" + CRLF.
            paraStr += String.Format("" & vbTab & "<b>{0}</b>: {1}" & vbCrLf, para.Name, para.Desc)
        Next

        Dim exampleStr As String = String.Empty
        If Examples IsNot Nothing Then
            For Each example As InfoBase In Examples
                exampleStr += example.Desc & vbCrLf
            Next
        End If

        ' Description, parameters and return value are each followed by two line breaks, and the
        ' examples end with a lone carriage return.
        Return String.Format("<b>Description:</b>{0}<b>Parameters:</b>{1}<b>Return Value:</b>{2}<b>Examples:</b> {3}", Desc + vbCrLf + vbCrLf, paraStr + vbCrLf + vbCrLf, ReturnVal + vbCrLf + vbCrLf, exampleStr & vbCr)
    End Function
End Class

Friend Class FunctionParaInfo
    Inherits InfoBase

    Public TypeName As String
    Public IsOptional As String
    Public DefaultVal As String

    Public Sub New(ByVal name As String, ByVal desc As String, ByVal pType As String, ByVal pIsOptional As String, ByVal pDefval As String)
        MyBase.New(name, desc)
        TypeName = pType
        IsOptional = pIsOptional
        DefaultVal = pDefval
    End Sub
End Class
