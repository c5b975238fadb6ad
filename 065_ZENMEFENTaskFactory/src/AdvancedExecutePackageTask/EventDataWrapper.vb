Imports Microsoft.SqlServer.Dts.Runtime

Namespace AdvancedExecutePackageTask

    ''' <summary>
    ''' The event sink handed to a child package while it loads, validates and runs: the
    ''' PackageEvents forwarder (from the 2008 version) under the name this version uses.
    ''' </summary>
    Friend Class EventDataWrapper
        Inherits PackageEvents

        Public Sub New(ByVal componentEvents As IDTSComponentEvents)
            MyBase.New(componentEvents)
        End Sub
    End Class

End Namespace
