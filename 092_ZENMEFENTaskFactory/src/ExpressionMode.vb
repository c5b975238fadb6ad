' Two modes passed with a row to ExpressionBaseUtil.IsRowExpression, steering validation between
' expression and direct-value checks.
Imports DTSPipeWraper = Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports DTSRuntimeWraper = Microsoft.SqlServer.Dts.Runtime.Wrapper

Imports PWExpression = ZENMEFEN.ExpressionEngine
Imports ZENMEFEN.ExpressionEngine
Imports DTSS2K = Microsoft.SqlServer.Dts.Runtime

Public Enum ExpressionMode
    DirectValue
    Expression
End Enum
