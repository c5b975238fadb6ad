' Declares an empty class with no custom property members.
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper

Namespace AdvancedLookupTransform
Public Class CustomProperties

   
End Class
End Namespace
