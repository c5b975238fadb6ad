''' <summary>
''' Declares kernel32's GetNativeSystemInfo; the private constructor prevents creating instances.
''' </summary>
Class NativeMethods

    Friend Declare Sub GetNativeSystemInfo Lib "kernel32.dll" (ByRef lpSystemInfo As SystemHelper.SYSTEM_INFO)

    Private Sub New()
    End Sub

End Class
