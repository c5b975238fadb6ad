' Declares an empty class with no members, so it does nothing.
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Public Class ProcessInputHelper

End Class
