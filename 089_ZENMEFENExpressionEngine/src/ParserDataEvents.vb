''' <summary>
''' Event-argument classes for parser events: one pairs a token with its position, the other carries
''' a token or sub-syntax string plus compiled syntax, level and an IsHandled flag.
''' </summary>
Public Class TokenSplitEventArg
	Inherits EventArgs
	Public Token As Token
	Public Position As Integer
	Sub New(ByVal tokenValue As Token, ByVal positionValue As Integer)
		Me.Token = tokenValue
		Me.Position = positionValue
	End Sub
End Class
Public Class TokenSyntaxConvertEventArgs
	Inherits EventArgs
	Public Token As Token
	Public SubSyntax As String
	Public CompiledSyntax As String
	Public Level As Integer
	Public IsHandled As Boolean = False
	Sub New(ByVal tkn As Token)
		Me.Token = tkn
	End Sub
	''' <summary>
	''' Only SubSyntax is set here, so Token stays Nothing; the other constructor likewise leaves
	''' SubSyntax Nothing.
	''' </summary>
	Sub New(ByVal subSyntaxValue As String)
		Me.SubSyntax = subSyntaxValue
	End Sub
End Class
