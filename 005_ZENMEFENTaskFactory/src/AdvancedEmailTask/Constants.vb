' Holds string constants for the task: the names of its persisted properties, plus the icon
' resource, UI type name and task type, which repeat the values given in the task class's DtsTask
' attribute.
Namespace AdvancedEmailTask
Public Class Constants
    Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.AdvancedEmailandSMS.ico"
    ''' <summary>
    ''' The PROPERTY_ values are spelled exactly like the public properties of AdvancedEmailTask, so
    ''' renaming a property there needs the matching change here.
    ''' </summary>
    Public Const PROPERTY_MESSAGE As String = "Message"
    Public Const PROPERTY_MAILCONNECTION As String = "MailConnection"
    Public Const PROPERTY_SUBJECT As String = "Subject"
    Public Const PROPERTY_SENDTO As String = "SendTo"
    Public Const PROPERTY_SENDTOTYPE As String = "SendToType"
    Public Const PROPERTY_SENDFROM As String = "SendFrom"
    Public Const PROPERTY_SENDTOCC As String = "SendToCC"
    Public Const PROPERTY_SENDTOBCC As String = "SendToBCC"
    Public Const PROPERTY_PRIORITY As String = "Priority"
    Public Const PROPERTY_ATTACHMENTS As String = "Attachments"
    Public Const PROPERTY_USE_PLAIN_TEXT = "UsePlainText"
    Public Const PROPERTY_PLAINTEXTMESSAGE As String = "PlainTextMessage"
    Public Const PROPERTY_MESSAGESOURCETYPE As String = "MessageSourceType"
    Public Const PROPERTY_MESSAGESOURCE As String = "MessageSource"
    Public Const EMAIL_CONNECTION_MANAGER As String = "EmailConnectionManager"
    Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.AdvancedEmailTask.UI.AdvancedEmailUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
    Public Const TASK_TYPE As String = "DTS100"
End Class
End Namespace
