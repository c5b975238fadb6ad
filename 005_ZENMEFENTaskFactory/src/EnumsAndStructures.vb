Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

#Region " Abstract Definitions "

''' <summary>
''' Define any common abstract definitions here
''' </summary>
''' <remarks></remarks>

#End Region

#Region " Interface Definitions "

''' <summary>
''' Define any common interfaces here
''' </summary>
''' <remarks></remarks>
Public Interface IExtendedPipelineComponent

    ''' <summary>
    ''' Connection and Transaction are typed as the provider-neutral DbConnection and
    ''' DbTransaction, so any ADO.NET provider can stand behind them without this contract
    ''' changing.
    ''' </summary>
    ReadOnly Property Connection() As System.Data.Common.DbConnection

    ReadOnly Property Transaction() As System.Data.Common.DbTransaction

    ReadOnly Property UsingExternalTransaction() As Boolean

    ReadOnly Property TempTableName() As String

    ''' <summary>
    ''' The parameters follow the same order as the SSIS FireInformation call. fireAgain is
    ''' ByRef so the callee can pass back whether further information events should still be
    ''' raised.
    ''' </summary>
    Sub ComponentFireInformation(ByVal informationCode As Integer, ByVal subComponent As String, _
                                 ByVal description As String, ByVal helpFile As String, ByVal helpContext As Integer, _
                                 ByRef fireAgain As Boolean)

    ''' <summary>
    ''' Converts a buffer data type constant to the corresponding runtime data type
    ''' </summary>
    ''' <param name="type">The DataType from the buffer</param>
    ''' <returns>Type value that represents the buffer type</returns>
    ''' <remarks></remarks>
    Function BufferTypeToDataRecordType(ByVal type As DataType) As Type

    ''' <summary>
    ''' Converts the input data type of a buffer to one that can be read by the 
    ''' execqueryextended method of the database connection.  Decides on setting 
    ''' the length of a buffer value type if it can or should be set.
    ''' </summary>
    Function ConvertBufferDataTypeToFitManaged(ByVal dt As DataType, ByRef isLong As Boolean) As DataType

End Interface

''' <summary>
''' Defines properties and methods for getting email from the incoming mail source.
''' </summary>
''' <remarks></remarks>
Public Interface IIncomingMailConnection

    ''' <summary>
    ''' The event is declared on the interface, so callers can subscribe through
    ''' IIncomingMailConnection without knowing the concrete connection type.
    ''' </summary>
    Event NonCriticalErrorThrown(ByVal message As String)

    ''' <summary>
    ''' Gets email from the incoming mail server
    ''' </summary>
    ''' <param name="columnFilters">Dictionary of filters, for the mapping API which supports Google-style search strings on other email fields</param>
    ''' <param name="attachmentsPath">The path where the attached file children will be saved if not supplied the default is the user's profile area.</param>
    ''' <param name="filterDelimiter">A delimiter used in applying filters to retrieved emails</param>
    ''' <returns>List of EmailMessage objects</returns>
    ''' <remarks></remarks>
    Function GetEmail(ByVal columnFilters As Generic.Dictionary(Of String, EmailColumnFilter), Optional ByVal attachmentsPath As String = Nothing, Optional ByVal filterDelimiter As String = "") As IList(Of EmailMessage)

    ''' <summary>
    ''' Deletes messages from the connections source server.
    ''' </summary>
    ''' <param name="messages">List of messages to delete</param>
    ''' <remarks></remarks>
    Sub DeleteMessages(ByVal messages As List(Of Chilkat.Email))

    ''' <summary>
    ''' Moves messages on the source mail server
    ''' </summary>
    ''' <param name="messages">List of messages to move</param>
    ''' <param name="folder">Folder that the messages will be moved to</param>
    ''' <remarks></remarks>
    Sub MoveMessages(ByVal messages As List(Of Chilkat.Email), ByVal folder As String)

End Interface

''' <summary>
''' Defines properties and methods for sending emails to a recipient. Encapsulates all data and functionality
''' required to a single interface
''' </summary>
''' <remarks></remarks>
Public Interface IOutgoingMailConnection
    ''' <summary>
    ''' Sends the html or plain text email to the specified recipient, or list of recipients
    ''' </summary>
    ''' <param name="messageTo">The recipient, or list of recipients, of the outgoing mail</param>
    ''' <param name="subject">The subject for the outgoing mail</param>
    ''' <param name="sendFrom">The value to be used as the sender of the outgoing mail</param>
    ''' <param name="body">The body of the email message</param>
    ''' <param name="cc">A list of semicolon separated email address that are to receive the message as a carbon copy</param>
    ''' <param name="bcc">A list of semicolon separated email address that are to receive the message as a blind carbon copy</param>
    ''' <param name="attachments">An array of attachments</param>
    ''' <param name="priority">The priortiy the message will be flagged for in the sender's mail client</param>
    ''' <param name="usePlainText">Specifies whether the message should be sent as plain text, or not</param>
    ''' <remarks>A text only email does not show the HTML coding in the message.</remarks>
    Sub SendMail(ByVal messageTo As String, ByVal subject As String, ByVal sendFrom As String, ByVal body As String, _
                 ByVal cc As String, ByVal bcc As String, ByVal attachments() As String, ByVal priority As Enums.MessagePriority, Optional ByVal usePlainText As Boolean = False)


    ''' <summary>
    ''' Sets the instance of a MailConnectionBase object, to a value that specifies which encryption to use
    ''' </summary>
    ''' <remarks></remarks>
    Property EncryptionType() As Enums.MailEncryptionTypeEnum


End Interface

''' <summary>
''' This holds zip settings only. No zip operation is declared here, so the actual work is done
''' by whatever code reads these properties.
''' </summary>
Public Interface IZip
    Property CreateSelfExtractingExe() As Boolean
    Property ZipCompressionLevel() As Enums.CompressionLevelEnum
    Property IncludeSubdirectories() As Boolean
    Property TemporaryDirectory() As String
End Interface

#End Region

#Region " Enum Definitions "

''' <summary>
''' Define any common enums here
''' </summary>
''' <remarks></remarks>
Public Enum enumExpressionTaskAction
    ''' <summary>
    ''' Only None and SetVarFromDirectValue have explicit values. The rest are numbered
    ''' implicitly as 2 through 6, so SetConnectionProperty = 6. Inserting a member before the
    ''' end shifts every later value, which changes the meaning of any action already held as an
    ''' integer.
    ''' </summary>
    None = 0
    SetVarFromDirectValue = 1
    SetVarFromExpression
    SetVarFromValueAndPlaceholder
    ReplacePlaceholder
    ExecuteFunction
    SetConnectionProperty
End Enum

#End Region

#Region " Structure Definitions "

''' <summary>
''' Define any common structures here
''' </summary>
''' <remarks></remarks>

#End Region
