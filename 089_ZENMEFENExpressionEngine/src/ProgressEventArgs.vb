''' <summary>
''' Progress counts, a current value against a maximum.
''' </summary>
Public Class ProgressEventArgs
    Inherits EventArgs

    Sub New(ByVal pMax As Long, ByVal pCur As Long)
        Me.Max = pMax
        Me.Current = pCur
    End Sub
    Public Property Max As Long
    Public Property Current As Long
End Class
