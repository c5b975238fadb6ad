' Declares one read-write string property, ErrorText, that each implementing type must supply.
Namespace AdvancedLookupCacheConnectionManager

    Public Interface IErrorText

#Region " Properties "

        Property ErrorText() As String

#End Region

    End Interface

End Namespace
