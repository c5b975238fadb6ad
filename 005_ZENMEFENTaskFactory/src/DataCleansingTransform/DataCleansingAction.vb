' Holds an action's name, description and parameter list as plain public fields.
Namespace DataCleansingTransform
    Public Class DataCleansingAction

        Public Name As String
        Public Description As String
        Public ActionParameters As List(Of DataCleansingActionParameter)


    End Class
End Namespace
