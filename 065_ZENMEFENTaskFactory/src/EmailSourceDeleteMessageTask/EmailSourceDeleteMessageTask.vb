Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Xml
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.TaskFactory.EmailConnectionManager

Namespace EmailSourceDeleteMessageTask

    ''' <summary>
    ''' Deletes the messages whose IDs the Email Source wrote to an object variable, or moves them
    ''' to FolderToMoveMessagesTo when a folder is given. The variable may hold a recordset or
    ''' DataTable (column MessageID, else the first column), a list of IDs, or a string of IDs
    ''' separated by ",", ";" or "|".
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never),
     DtsTask(DisplayName:="TF Email Source Delete Message Task",
             Description:="Deletes or moves the email messages read by the Email Source",
             TaskType:="DTS100",
             UITypeName:="ZENMEFEN.TaskFactory.EmailSourceDeleteMessageTask.UI.EmailSourceDeleteMessageTaskUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39",
             IconResource:="ZENMEFEN.TaskFactory.EmailSource.ico"),
     System.Runtime.InteropServices.Guid("314E01BE-0BCE-4814-8486-0BCBBB7C1F65")>
    Public Class EmailSourceDeleteMessageTask
        Inherits Task
        Implements IDTSComponentPersist

        <TaskProperty()> Public Property MailConnection As String = String.Empty
        <TaskProperty()> Public Property MessageIDsVariable As String = String.Empty
        <TaskProperty()> Public Property FolderToMoveMessagesTo As String = String.Empty

        Public Overrides Function Validate(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents, log As IDTSLogging) As DTSExecResult
            Licensing.CheckLicense("IsEmailSourceEnabled")

            If String.IsNullOrEmpty(MailConnection) OrElse Not connections.Contains(MailConnection) Then
                componentEvents.FireError(0, "Validate", "Please select an email connection manager.", String.Empty, 0)
                Return DTSExecResult.Failure
            End If
            If String.IsNullOrEmpty(MessageIDsVariable) OrElse Not variableDispenser.Contains(MessageIDsVariable) Then
                componentEvents.FireError(0, "Validate", "Please select the variable that holds the message IDs.", String.Empty, 0)
                Return DTSExecResult.Failure
            End If
            Return DTSExecResult.Success
        End Function

        Public Overrides Function Execute(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents, log As IDTSLogging, transaction As Object) As DTSExecResult
            Try
                Dim ids As HashSet(Of String) = ReadMessageIds(SharedMethods.GetVariable(variableDispenser, MessageIDsVariable))
                If ids.Count = 0 Then
                    componentEvents.FireInformation(0, "Execute", "No message IDs were given, so no message was changed.", String.Empty, 0, False)
                    Return DTSExecResult.Success
                End If

                Dim connection As BaseMailConnection = TryCast(connections(MailConnection).AcquireConnection(transaction), BaseMailConnection)
                Dim incoming As IIncomingMailConnection = TryCast(connection, IIncomingMailConnection)
                If incoming Is Nothing Then
                    Throw New InvalidOperationException("The connection manager '" & MailConnection & "' does not read email (POP3 or IMAP).")
                End If
                AddHandler incoming.NonCriticalErrorThrown, Sub(message As String) componentEvents.FireWarning(0, "Execute", message, String.Empty, 0)

                Dim messages As New List(Of Chilkat.Email)
                For Each message As EmailMessage In incoming.GetEmail(Nothing)
                    If ids.Contains(message.MessageID) Then
                        messages.Add(DirectCast(message.OriginalMessage, Chilkat.Email))
                    End If
                Next

                If String.IsNullOrEmpty(FolderToMoveMessagesTo) Then
                    incoming.DeleteMessages(messages)
                    componentEvents.FireInformation(0, "Execute", String.Format("Deleted {0} message(s).", messages.Count), String.Empty, 0, False)
                Else
                    incoming.MoveMessages(messages, FolderToMoveMessagesTo)
                    componentEvents.FireInformation(0, "Execute", String.Format("Moved {0} message(s) to '{1}'.", messages.Count, FolderToMoveMessagesTo), String.Empty, 0, False)
                End If
                connection.ReleaseConnection()
                Return DTSExecResult.Success
            Catch ex As Exception
                componentEvents.FireError(0, "Execute", ex.Message, String.Empty, 0)
                Return DTSExecResult.Failure
            End Try
        End Function

        Private Shared Function ReadMessageIds(value As Object) As HashSet(Of String)
            Dim ids As New HashSet(Of String)
            If value Is Nothing OrElse TypeOf value Is DBNull Then
                Return ids
            End If

            Dim text As String = TryCast(value, String)
            If text IsNot Nothing Then
                For Each id As String In text.Split(New Char() {","c, ";"c, "|"c}, StringSplitOptions.RemoveEmptyEntries)
                    ids.Add(id.Trim())
                Next
                Return ids
            End If

            Dim table As DataTable = TryCast(value, DataTable)
            If table Is Nothing AndAlso Not TypeOf value Is IEnumerable Then
                ' An ADO recordset, as the Recordset Destination writes it.
                table = New DataTable()
                Using adapter As New OleDbDataAdapter()
                    adapter.Fill(table, value)
                End Using
            End If
            If table IsNot Nothing Then
                Dim column As Integer = If(table.Columns.Contains("MessageID"), table.Columns("MessageID").Ordinal, 0)
                For Each row As DataRow In table.Rows
                    If Not row.IsNull(column) Then ids.Add(row(column).ToString())
                Next
                Return ids
            End If

            For Each item As Object In DirectCast(value, IEnumerable)
                If item IsNot Nothing Then ids.Add(item.ToString())
            Next
            Return ids
        End Function

        Public Sub LoadFromXML(node As XmlElement, infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.LoadFromXML
            PropertyPersister.LoadFromXML(Me, node, infoEvents)
        End Sub

        Public Sub SaveToXML(doc As XmlDocument, infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.SaveToXML
            PropertyPersister.SaveToXML(Me, doc)
        End Sub
    End Class

End Namespace
