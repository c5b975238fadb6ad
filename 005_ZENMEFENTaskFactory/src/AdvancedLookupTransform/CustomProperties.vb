' An empty class in this namespace that declares no members.
Namespace AdvancedLookupTransform
    Public Class CustomProperties

    End Class
End Namespace
