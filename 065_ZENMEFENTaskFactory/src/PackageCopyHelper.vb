Imports System.ComponentModel
Imports Microsoft.SqlServer.Dts.Runtime

''' <summary>
''' Copies connection managers and variables into a package: the ControlFlowBuilder (from the 2008
''' version) under the name this version uses.
''' </summary>
Friend Class PackageCopyHelper
    Inherits ControlFlowBuilder

    Public Sub New(ByVal package As Package)
        MyBase.New(package)
    End Sub

    Public Shared Function CopyPackageVariablesToPackage(ByVal variables As Variables, ByVal name As String, ByVal [nameSpace] As String, ByVal dataType As TypeCode, ByVal value As Object, ByVal description As String, ByVal expression As String, ByVal site As ISite) As Variable
        Return AddSsisVariable(variables, name, [nameSpace], dataType, value, description, expression, site)
    End Function
End Class
