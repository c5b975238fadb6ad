' Imports the expression engine and the SSIS runtime and pipeline namespaces for
' ProcessInputHelper, which has no members.
Imports ZENMEFEN.ExpressionEngine
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper

Public Class ProcessInputHelper

End Class
