''' <summary>
''' HRESULTs that the pipeline components raise when the designer asks for a change to their
''' inputs or outputs that they do not allow (the SSIS DTS_E_* codes).
''' </summary>
Friend NotInheritable Class ErrorCodes
    Public Const DTS_E_CANTINSERTOUTPUT As Integer = -1071611889
    Public Const DTS_E_CANTDELETEINPUT As Integer = -1071611888
    Public Const DTS_E_CANTDELETEOUTPUT As Integer = -1071611887

    Private Sub New()
    End Sub
End Class
