Imports System.ComponentModel
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports Microsoft.DataTransformationServices.Controls
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Imports System.Xml.Serialization
Imports System.Management
Imports System.Runtime.Serialization
''' <summary>
''' Serializable holder of connection settings. It builds OLE DB, SMO, SMTP or SqlClient style
''' strings from its fields. The plain password is kept out of serialized data, which carries only
''' EncryptedPassword, encrypted with a key taken from this machine's processor id.
''' </summary>
<Serializable()>
Public Class ConnectionInfo

    ''' <summary>
    ''' Set only by the ConnectionLocationType setter: True for FILESYSTEM, VS_SSISProject and
    ''' VS_Solution.
    ''' </summary>
    Public IsFileConnection As Boolean
    Public IsRemoteFileSystem As Boolean

    ''' <summary>
    ''' IsFileConnection is recomputed only when the setter gets a value different from this one, so
    ''' assigning the current value leaves both unchanged.
    ''' </summary>
    Private m_ConnectionLocationType As enumConnectionLocationType

    Public SSISFolder As String
    Public SSISStoreFolder As String


    Public DataSource As String
    Public UserName As String
    ''' <summary>
    ''' Neither serializer writes this field; OnSerializingMethod copies it encrypted into
    ''' EncryptedPassword, and OnDeserializedMethod restores it from there.
    ''' </summary>
    <NonSerialized(), XmlIgnore()>
    Public Password As String
    Public Port As String
    Public DefaultCatalog As String
    Public Provider As String = "SQLOLEDB"
    Public ExtendedAttributes As String = ""
    Public UseWindowsAuthentication As Boolean = True
    Public CommandTimeOut As Integer = 300
    Public ConnectionTimeOut As Integer = 60
    Public Recursive As Boolean

    ''' <summary>
    ''' Base64 DES ciphertext of Password. It is filled just before serializing and decrypted right
    ''' after deserializing.
    ''' </summary>
    Public EncryptedPassword As String

    ''' <summary>
    ''' Not serialized, so after deserialization the getters rebuild the string from the fields
    ''' unless it is set again.
    ''' </summary>
    <NonSerialized(),
    XmlIgnore()> Private m_ConnectionString As String

    <NonSerialized(), XmlIgnore()> Private m_NewConnectionInfo As ConnectionInfo

    Private m_RemoteServerName As String

    Private m_DBConnection As DbConnection
    Public Property DBConnection As DbConnection
        Get
            Return m_DBConnection
        End Get
        Set(ByVal value As DbConnection)
            m_DBConnection = value
        End Set
    End Property

    Private mConnectionManager As Object
    Public Property ConnectionManager As Object
        Get
            Return mConnectionManager
        End Get

        Set(ByVal value As Object)
            mConnectionManager = value
        End Set

    End Property

    Public Property ConnectionLocationType() As enumConnectionLocationType
        Get
            Return m_ConnectionLocationType
        End Get
        Set(value As enumConnectionLocationType)
            ' For example, setting VS_Solution on an instance holding another type sets
            ' IsFileConnection True; setting VS_Solution a second time changes nothing.
            If m_ConnectionLocationType <> value Then
                If value = enumConnectionLocationType.FILESYSTEM Or value = enumConnectionLocationType.VS_SSISProject Or value = enumConnectionLocationType.VS_Solution Then
                    IsFileConnection = True
                Else
                    IsFileConnection = False
                End If
                m_ConnectionLocationType = value
            End If
        End Set
    End Property

    Public Property RemoteServerName As String
        Get
            Return m_RemoteServerName
        End Get
        Set(ByVal value As String)
            m_RemoteServerName = value
        End Set
    End Property

    Private m_RemoteDrive As String

    Public Property RemoteDrive As String
        Set(value As String)
            m_RemoteDrive = value
        End Set
        Get
            Return m_RemoteDrive
        End Get
    End Property

    Private m_RemoteSharedFolder As String

    Public Property RemoteSharedFolder As String
        Set(value As String)
            m_RemoteSharedFolder = value
        End Set
        Get
            Return m_RemoteSharedFolder
        End Get
    End Property

    Private m_UseSharedFolderAsRemotePath As Boolean

    Public Property UseSharedFolderAsRemotePath() As Boolean
        Get
            Return m_UseSharedFolderAsRemotePath
        End Get
        Set(ByVal value As Boolean)
            m_UseSharedFolderAsRemotePath = value
        End Set
    End Property

    Public Property NewConnectionInfo() As ConnectionInfo
        Get
            Return m_NewConnectionInfo
        End Get
        Set(value As ConnectionInfo)
            m_NewConnectionInfo = value
        End Set
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Each overload passes its values through SetConnectionInfo; this one fixes the provider to
    ''' "SQLOLEDB".
    ''' </summary>
    Public Sub New(ByVal sDataSource As String, ByVal sUserName As String, _
                   ByVal sPassword As String, ByVal bTrustedConn As Boolean, _
                   ByVal sDefaultCatalog As String)
        SetConnectionInfo(sDataSource, sUserName, sPassword, bTrustedConn, _
                          sDefaultCatalog, "SQLOLEDB")
    End Sub

    Public Sub New(ByVal sDataSource As String, ByVal sUserName As String, _
                   ByVal sPassword As String, ByVal bTrustedConn As Boolean, _
                   ByVal sDefaultCatalog As String, ByVal sProvider As String)
        SetConnectionInfo(sDataSource, sUserName, sPassword, bTrustedConn, _
                          sDefaultCatalog, sProvider)
    End Sub

    Public Sub New(ByVal sDataSource As String, ByVal sUserName As String, _
                   ByVal sPassword As String, ByVal bTrustedConn As Boolean, _
                   ByVal sDefaultCatalog As String, ByVal sProvider As String, _
                   ByVal sExtendedAttributes As String)
        SetConnectionInfo(sDataSource, sUserName, sPassword, bTrustedConn, _
                          sDefaultCatalog, sProvider)
        ' ExtendedAttributes is read only by the SMTP branch of BuildConnectionString.
        ExtendedAttributes = sExtendedAttributes
    End Sub

    Public Sub SetConnectionInfo(ByVal sDataSource As String, ByVal sUserName As String, _
                             ByVal sPassword As String, ByVal bTrustedConn As Boolean, _
                             ByVal sDefaultCatalog As String, Optional ByVal sProvider As String = "")
        DataSource = sDataSource
        UserName = sUserName
        Password = sPassword
        UseWindowsAuthentication = bTrustedConn
        DefaultCatalog = sDefaultCatalog
        ' An empty provider keeps the current Provider, which is "SQLOLEDB" unless changed.
        If sProvider <> "" Then
            Provider = sProvider
        End If
    End Sub

    ''' <summary>
    ''' Any non-empty stored string is returned as is, and bHidePassword then has no effect;
    ''' otherwise the string is built from the fields. SqlConnectionString shares the same stored
    ''' string, so setting either property overrides both.
    ''' </summary>
    Public Property ConnectionString(Optional ByVal bHidePassword As Boolean = False) As String
        Get
            If m_ConnectionString <> "" Then
                ConnectionString = m_ConnectionString
            Else
                ConnectionString = BuildConnectionString(bHidePassword)
            End If
        End Get
        Set(ByVal value As String)
            m_ConnectionString = value
        End Set
    End Property

    ''' <summary>
    ''' Uses the same override as ConnectionString, but builds a form without a Provider key for
    ''' SqlClient.
    ''' </summary>
    Public Property SqlConnectionString(Optional ByVal bHidePassword As Boolean = False) As String
        Get
            If m_ConnectionString <> "" Then
                SqlConnectionString = m_ConnectionString
            Else
                SqlConnectionString = BuildSqlConnectionString(bHidePassword)
            End If
        End Get
        Set(value As String)
            m_ConnectionString = value
        End Set
    End Property
    Private Function BuildConnectionString(Optional ByVal bHidePassword As Boolean = False) As String

        ' Provider is matched case-insensitively via ToUpper. For example, "smoserver" with
        ' DataSource "" and Windows authentication gives
        ' "SqlServerName=(local);UserName=;Password=...;UseWindowsAuthentication=True;".
        If (Provider.ToUpper() = "SMOSERVER") Then
            BuildConnectionString = "SqlServerName=" & IIf(DataSource <> "", DataSource, "(local)").ToString() & _
                                    ";UserName=" & UserName & _
                                    ";Password=" & IIf(bHidePassword, "", Password).ToString() & _
                                    ";UseWindowsAuthentication=" & IIf(UseWindowsAuthentication, "True", "False").ToString() & ";"
        ElseIf (Provider.ToUpper() = "SMTP") Then
            ' The SMTP branch has no "(local)" default. ExtendedAttributes is appended with a
            ' single trailing semicolon ensured: DataSource "mail" plus "EnableSsl=True" gives
            ' "SmtpServer=mail;UseWindowsAuthentication=True;EnableSsl=True;".
            If (String.IsNullOrEmpty(ExtendedAttributes)) Then
                BuildConnectionString = "SmtpServer=" & IIf(DataSource <> "", DataSource, "").ToString() & _
                                        ";UseWindowsAuthentication=" & IIf(UseWindowsAuthentication, "True", "False").ToString() & ";"
            Else
                BuildConnectionString = "SmtpServer=" & IIf(DataSource <> "", DataSource, "").ToString() & _
                                        ";UseWindowsAuthentication=" & IIf(UseWindowsAuthentication, "True", "False").ToString() & ";" & _
                                        ExtendedAttributes & _
                                        IIf(ExtendedAttributes.Trim.EndsWith(";"), "", ";").ToString()
            End If
        Else
            ' SQL login puts the user and password inline; Initial Catalog is left out when
            ' DefaultCatalog is empty. For DataSource "SRV" and user "u" with bHidePassword True,
            ' the result is "Provider=SQLOLEDB;Data Source=SRV;User Id=u;Password=".
            If Not UseWindowsAuthentication Then
                BuildConnectionString = "Provider=" & Provider & ";Data Source=" & _
                        IIf(DataSource <> "", DataSource, "(local)").ToString() & _
                        IIf(DefaultCatalog = "", "", ";Initial Catalog=" & DefaultCatalog).ToString() & _
                        ";User Id=" & UserName & _
                        ";Password=" & IIf(bHidePassword, "", Password).ToString()

            Else
                ' With Windows authentication no credentials are written. For DataSource "" and
                ' DefaultCatalog "db", the result is "Provider=SQLOLEDB;Integrated
                ' Security=SSPI;Persist Security Info=False;Data Source=(local);Initial
                ' Catalog=db".
                BuildConnectionString = "Provider=" & Provider & _
                        ";Integrated Security=SSPI;Persist Security Info=False;Data Source=" & _
                        IIf(DataSource <> "", DataSource, "(local)").ToString() & _
                        IIf(DefaultCatalog = "", "", ";Initial Catalog=" & DefaultCatalog).ToString()
            End If
        End If

    End Function


    Private Function BuildSqlConnectionString(Optional ByVal bHidePassword As Boolean = False) As String

        ' Same rules as the OLE DB form, without the Provider key.
        If Not UseWindowsAuthentication Then
            BuildSqlConnectionString = "Data Source=" & _
                    IIf(DataSource <> "", DataSource, "(local)").ToString() & _
                    IIf(DefaultCatalog = "", "", ";Initial Catalog=" & DefaultCatalog).ToString() & _
                    ";User Id=" & UserName & _
                    ";Password=" & IIf(bHidePassword, "", Password).ToString()

        Else
            BuildSqlConnectionString = "Integrated Security=SSPI;Persist Security Info=False;Data Source=" & _
                    IIf(DataSource <> "", DataSource, "(local)").ToString() & _
                    IIf(DefaultCatalog = "", "", ";Initial Catalog=" & DefaultCatalog).ToString()
        End If
    End Function

#Region "Serialization"
    ''' <summary>
    ''' Runs under formatters that honour serialization callbacks, such as BinaryFormatter;
    ''' XmlSerializer does not call it. An empty Password leaves EncryptedPassword as it was, and
    ''' any failure sets it to Nothing.
    ''' </summary>
    <OnSerializing()>
    Friend Sub OnSerializingMethod(ByVal context As StreamingContext)
        Try
            If Not String.IsNullOrEmpty(Me.Password) Then
                Dim machineKey As String = MachineHash
                Me.EncryptedPassword = En(Me.Password, machineKey)
            End If
        Catch ex As Exception
            Me.EncryptedPassword = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Password is Nothing at this point because it was not serialized. The key comes from the
    ''' current machine's processor id, so data written on another machine does not decrypt to the
    ''' original text. Failures are swallowed, and Password stays Nothing when De fails.
    ''' </summary>
    <OnDeserialized()>
    Friend Sub OnDeserializedMethod(ByVal context As StreamingContext)
        Try
            If Not String.IsNullOrEmpty(Me.EncryptedPassword) Then
                Dim machineKey As String = MachineHash
                Me.Password = De(Me.EncryptedPassword, machineKey)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Cache for the processor id. An empty result is not cached, so CpuID is queried again on the
    ''' next read.
    ''' </summary>
    Private _MachineHash As String
    Public ReadOnly Property MachineHash As String
        Get
            If Len(_MachineHash) = 0 Then
                _MachineHash = CpuID()
            End If
            MachineHash = _MachineHash
        End Get
    End Property
    ''' <summary>
    ''' Queries WMI Win32_Processor and returns ProcessorId of the first instance only, or an empty
    ''' string when there are no instances. Exceptions reach the caller; the serialization hooks
    ''' catch them.
    ''' </summary>
    Public Function CpuID() As String

        Const wminame As String = "Win32_Processor"
        Const wmiproperty As String = "ProcessorId"

        ' cpuInfo will hold the returned hardware information
        Dim cpuInfo As String = ""

        ' Define search query
        Dim wmiquery As String = "SELECT * FROM " & wminame

        ' Define search object based on query
        Using searchProcedure As New _
          ManagementObjectSearcher(wmiquery)

            ' Process each object (should be only one) in the collection

            Using results As ManagementObjectCollection = searchProcedure.Get()
                ' Exit For stops after the first processor; Using disposes that item before
                ' leaving the loop.
                For Each item As ManagementObject In results
                    Using item
                        cpuInfo = item(wmiproperty).ToString()
                    End Using
                    Exit For
                Next
            End Using
        End Using
        ' Return the hardware value
        CpuID = cpuInfo

    End Function

    ''' <summary>
    ''' Uses the first 8 characters of the key, as UTF-8 bytes, as the DES key with a fixed IV. DES
    ''' needs exactly 8 key bytes, so a key text giving any other byte count makes the call throw
    ''' and En return Nothing. Output is Base64.
    ''' </summary>
    Private Function En(ByVal strText As String, ByVal strEncrKey As String) As String
        Dim byKey() As Byte = {}
        Dim IV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}

        Try
            byKey = System.Text.Encoding.UTF8.GetBytes(Left(strEncrKey, 8))

            Dim des As New DESCryptoServiceProvider()
            Dim inputByteArray() As Byte = Encoding.UTF8.GetBytes(strText)
            Dim ms As New MemoryStream()
            Dim cs As New CryptoStream(ms, des.CreateEncryptor(byKey, IV), CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            ' FlushFinalBlock writes the last padded block into ms before ToArray reads it;
            ' without it the output would be short.
            cs.FlushFinalBlock()
            En = Convert.ToBase64String(ms.ToArray())
        Catch ex As Exception
            En = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reverses En with the same key rule and IV: decode Base64, decrypt, then read the bytes as
    ''' UTF-8. Bad Base64 or a key whose padding check fails throws, and De returns Nothing.
    ''' </summary>
    Private Function De(ByVal strText As String, ByVal sDecrKey As String) As String
        Dim byKey() As Byte = {}

        Dim IV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}

        Try
            byKey = System.Text.Encoding.UTF8.GetBytes(Left(sDecrKey, 8))

            ' The size here does not matter, because FromBase64String replaces the whole array.
            Dim inputByteArray(strText.Length) As Byte

            Dim des As New DESCryptoServiceProvider()
            inputByteArray = Convert.FromBase64String(strText)
            Dim ms As New MemoryStream()
            Dim cs As New CryptoStream(ms, des.CreateDecryptor(byKey, IV), CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            cs.FlushFinalBlock()
            De = Encoding.UTF8.GetString(ms.ToArray())
        Catch ex As Exception
            De = Nothing
        End Try

    End Function
#End Region
End Class
