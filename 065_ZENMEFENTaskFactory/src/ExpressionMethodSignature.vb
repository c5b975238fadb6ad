' Delegate shape: a variables Hashtable and pipeline buffer passed by reference, a row-changed
' flag, returning Object.
Imports Microsoft.SqlServer

Public Delegate Function ExpressionMethodSignature(ByRef arrVars As Hashtable, ByRef buffer As Dts.Pipeline.PipelineBuffer, ByVal rowChanged As Boolean) As Object
