''' <summary>
''' An exception that records the failing formula and position, plus the formula text cut off at the
''' error.
''' </summary>
<Serializable()> _
Public Class ParserException
    Inherits System.Exception
    Public ReadOnly formula As String
    Public ReadOnly pos As Integer

    Public ExpressionWithErrorLocation As String

    ' simple message
    Friend Sub New(ByVal message As String, ByVal formula As String, ByVal pos As Integer)
        MyBase.New(message)

        Me.formula = formula
        Me.pos = pos

        Try
            ' If formula is Nothing or pos is out of range, Substring throws and this field stays
            ' Nothing.
            ExpressionWithErrorLocation = formula.Substring(0, pos) & "<<Error occurred here (position: " & pos & ")>>"
        Catch ex As Exception

        End Try

    End Sub


End Class
