' Defines a serializable exception for failed email connections, whose constructors only forward
' the message, inner exception or serialization data to Exception.
Imports System
Imports System.Runtime.Serialization


Namespace EmailConnectionManager
    <Serializable()> _
    Public Class EmailConnectionFailedException
        Inherits Exception

#Region "Constructors"

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            MyBase.New(message, innerException)
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        ''' <summary>
        ''' The runtime needs this constructor to rebuild the exception on deserialization, for
        ''' example when it crosses an AppDomain boundary.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub
#End Region

    End Class
End Namespace
