' Plain data holder pairing an action's name and description with its parameter definitions.
Imports System.Collections.Generic
Namespace DataCleansingTransform
	Public Class DataCleansingAction
		Public Name As String
		Public Description As String
		Public ActionParameters As List(Of DataCleansingActionParameter)
	End Class
End Namespace
