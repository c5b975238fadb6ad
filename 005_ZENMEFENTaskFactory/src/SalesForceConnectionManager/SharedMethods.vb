' Helpers that look up a named runtime connection on a pipeline component's metadata, wrap it as a
' ConnectionManager, and then acquire a SalesForceConnection from that manager. A caller resolves
' the manager first and then passes it to GetConnectionFromConnectionManager. The first method can
' return Nothing, and the second rejects Nothing with ArgumentNullException, so a caller chaining
' them must handle that case.
Imports System.Security
Imports System.Security.Cryptography
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper

Namespace SalesForceConnectionManager
    Public Class SharedMethods

        Public Shared Function GetConnectionManagerFromRuntimeCollection(ByVal runtimeConnectionName As String, _
        ByVal metaData As IDTSComponentMetaData100) As ConnectionManager

            If runtimeConnectionName Is Nothing Then
                Throw New ArgumentNullException("runtimeConnectionName")
            End If
            If metaData Is Nothing Then
                Throw New ArgumentNullException("metaData")
            End If
            If metaData.RuntimeConnectionCollection Is Nothing Then
                Throw New Exception("Runtime connection collection is null")
            Else
                Dim connection As IDTSRuntimeConnection100 = metaData.RuntimeConnectionCollection.Item(runtimeConnectionName)
                If connection Is Nothing Then
                    Throw New Exception(String.Concat("Unable to find runtime connection with name """, runtimeConnectionName, """."))
                Else
                    Dim connectionManager As ConnectionManager = DtsConvert.GetWrapper(connection.ConnectionManager)
                    ' If reading InnerObject throws NullReferenceException, the method returns
                    ' Nothing instead of the wrapper; the value read is not used for anything
                    ' else.
                    Try
                        Dim mgr As Object = connectionManager.InnerObject
                    Catch nrex As NullReferenceException
                        Return Nothing
                    End Try
                    Return connectionManager
                End If
            End If

        End Function

        Public Shared Function GetConnectionFromConnectionManager(ByVal connectionManager As ConnectionManager) As SalesForceConnection
            If connectionManager Is Nothing Then
                Throw New ArgumentNullException("connectionManager")
            End If

            Dim connection As SalesForceConnection = Nothing

            ' The transaction argument is Nothing; if the manager hands back an object of another
            ' type, the cast throws InvalidCastException, while a Nothing result passes through as
            ' Nothing.
            connection = CType(connectionManager.AcquireConnection(Nothing), SalesForceConnection)

            Return connection

        End Function

    End Class

End Namespace
