' Checks the value an expression produced against an expected value. Assert dispatches on
' ExpressionAssertAction, and Equal is the only action it handles. A failed check throws an
' exception whose text starts with Message, so True is the only value ever returned. GetString
' turns values into readable text for those failure messages.
#Region "Testting Assertion Classes"
Public Class ExpressionAssert
    Public Property Enabled As Boolean = True
    Public Property ExpressionAssertAction As ExpressionAssertAction
    Public Property Message As String
    Public Property Result As Object
    Public Property Value1 As Object
    Public Property Value2 As Object

    Public Sub New(ByVal val As Object, ByVal action As ExpressionAssertAction)
        Value1 = val
        Me.ExpressionAssertAction = action
    End Sub

    ''' <summary>
    ''' Checks the value already stored in Result, which the caller must set first.
    ''' </summary>
    Public Function Assert() As Boolean
        Return Assert(Result)
    End Function

    ''' <summary>
    ''' Any action other than Equal throws at once, even when the values match.
    ''' </summary>
    Public Function Assert(ByVal resultVal As Object) As Boolean
        Select Case ExpressionAssertAction
            Case ZENMEFEN.ExpressionEngine.ExpressionAssertAction.Equal
                AssertEqual(resultVal)
            Case Else
                Throw New Exception("Assert Action " & ExpressionAssertAction.ToString & " is not implemented")
        End Select

        Return True
    End Function

    ''' <summary>
    ''' Nothing becomes "&lt;NULL&gt;" and any value whose text is empty becomes "&lt;BLANK&gt;".
    ''' Byte arrays are decoded as UTF-8 so the message shows readable text.
    ''' </summary>
    Private Function GetString(ByVal v As Object) As String

        If v Is Nothing Then Return "<NULL>"
        If v.ToString = String.Empty Then Return "<BLANK>"
        If TypeOf v Is Byte() Then
            Return System.Text.Encoding.UTF8.GetString(DirectCast(v, Byte()))
        End If

        Return v.ToString
    End Function

    Public Function AssertEqual(ByVal resultVal As Object) As Boolean
        If Value1 Is Nothing Then
            ' A non-null result still passes when its text is exactly "<NULL>", because GetString
            ' returns that text unchanged.
            If resultVal IsNot Nothing AndAlso GetString(resultVal) <> "<NULL>" Then
                Throw New Exception(Message & "Expected [NULL] but returned [" & GetString(resultVal) & "]")
            End If
        Else
            ' If only one side is a byte array, the check always fails. If both are byte arrays,
            ' they are compared byte by byte rather than by reference.
            If TypeOf resultVal Is Byte() OrElse TypeOf Value1 Is Byte() Then
                Dim sValue1 As String = GetString(Value1)
                Dim sresultVal As String = GetString(resultVal)

                If Not (TypeOf resultVal Is Byte() AndAlso TypeOf Value1 Is Byte()) OrElse Not ByteArrayCompare(resultVal, Value1) Then
                    Throw New Exception(Message & "ByArray not Equal. Expected [ByteToStr:" & sValue1 & "] but returned [ByteToStr:" & sresultVal & "]")
                End If
            Else
                ' The values are Object, so the late-bound <> operator compares them after
                ' run-time type conversion instead of requiring the same type.
                If resultVal Is Nothing OrElse resultVal <> Value1 Then
                    Throw New Exception(Message & "Expected [" & GetString(Value1) & "] but returned [" & GetString(resultVal) & "]")
                End If
            End If

        End If


        Return True
    End Function

    ''' <summary>
    ''' Arrays of different lengths are unequal. Otherwise the first differing index ends the loop,
    ''' so two empty arrays are equal.
    ''' </summary>
    Private Shared Function ByteArrayCompare(ByVal a1 As Byte(), ByVal a2 As Byte()) As Boolean

        If a1.Length <> a2.Length Then
            Return False
        End If

        For i As Integer = 0 To a1.Length - 1

            If a1(i) <> a2(i) Then
                Return False
            End If
        Next

        Return True

    End Function
End Class


#End Region
