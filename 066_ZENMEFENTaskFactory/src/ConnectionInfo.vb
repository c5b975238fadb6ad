Imports System.Data.Common
Imports System.Xml.Serialization
Imports System.Runtime.Serialization
Imports System.Management

Imports System.IO
Imports Microsoft.SqlServer.Dts.Runtime

''' <summary>
''' Holds one connection's settings and turns them into connection strings. The class is
''' Serializable, so formatter serialization stores each field not marked NonSerialized. The plain
''' password stays out of the stored form; only its encrypted copy is written.
''' </summary>
<Serializable()> _
Public Class ConnectionInfo

#Region "Private Connection Fields"
    ''' <summary>
    ''' Kept in step with ConnectionLocationType by that property's setter, but it can also be
    ''' assigned directly.
    ''' </summary>
    Public IsFileConnection As Boolean
    Public IsRemoteFileSystem As Boolean
    Private m_ConnectionLocationType As enumConnectionLocationType
    Public SSISFolder As String
    Public SSISStoreFolder As String
    Public DataSource As String
    Public UserName As String
    ''' <summary>
    ''' Excluded from both binary and XML serialization; it reaches storage only as
    ''' EncryptedPassword, which SerializedPassword fills just before serialization.
    ''' </summary>
    <NonSerialized()> _
    <XmlIgnore()> _
    Public Password As String
    Public Port As String
    Public DefaultCatalog As String
    ''' <summary>
    ''' Matched case-insensitively against SMOSERVER and SMTP in BuildConnectiongString; any other
    ''' value is written verbatim after "Provider=".
    ''' </summary>
    Public Provider As String = "SQLOLEDB"
    Public ExtendedAttributes As String = ""
    Public UseWindowsAuthentication As Boolean = True
    Public CommandTimeOut As Integer = 300
    Public ConnectionTimeOut As Integer = 60
    Public Recursive As Boolean
    ''' <summary>
    ''' Base64 text produced by EncryptString; DeSerializedPassword turns it back into Password
    ''' after load.
    ''' </summary>
    Public EncryptedPassword As String
    ''' <summary>
    ''' An explicit override for both connection-string properties; it is not persisted, so a
    ''' deserialized object rebuilds its string from the fields.
    ''' </summary>
    <NonSerialized()> _
    <XmlIgnore()> _
    Private _ConnectionString As String
    <NonSerialized()> _
    <XmlIgnore()> _
    Private _NewConnectionInfo As ConnectionInfo
#End Region

#Region "Constructors"
    ''' <summary>
    ''' A public parameterless constructor is required by XmlSerializer; all fields keep their
    ''' declared defaults.
    ''' </summary>
    Sub New()

    End Sub

    Sub New(ByVal sDataSource As String, ByVal sUserName As String, ByVal sPassword As String, ByVal bTrustedConn As Boolean, ByVal sDefaultCatalog As String)
        SetConnectionInfo(sDataSource, sUserName, sPassword, bTrustedConn, sDefaultCatalog, "SQLOLEDB")
    End Sub

    Sub New(ByVal sDataSource As String, ByVal sUserName As String, ByVal sPassword As String, ByVal bTrustedConn As Boolean, ByVal sDefaultCatalog As String, ByVal sProvider As String)
        SetConnectionInfo(sDataSource, sUserName, sPassword, bTrustedConn, sDefaultCatalog, sProvider)
    End Sub

    ''' <summary>
    ''' ExtendedAttributes is only read by the SMTP branch of BuildConnectiongString.
    ''' </summary>
    Sub New(ByVal sDataSource As String, ByVal sUserName As String, ByVal sPassword As String, ByVal bTrustedConn As Boolean, ByVal sDefaultCatalog As String, ByVal sProvider As String, ByVal sExtendedAttributes As String)
        SetConnectionInfo(sDataSource, sUserName, sPassword, bTrustedConn, sDefaultCatalog, sProvider)
        Me.ExtendedAttributes = sExtendedAttributes
    End Sub
#End Region

#Region "Connection Properties"
    Private m_DBConnection As DbConnection
    Property DBConnection() As DbConnection
        Get
            Return m_DBConnection
        End Get
        Set(ByVal value As DbConnection)
            m_DBConnection = value
        End Set

    End Property

    Private mConnectionManager As Object
    Public Property ConnectionManager() As Object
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
        Set(ByVal value As enumConnectionLocationType)
            ' IsFileConnection is only recalculated when the location type actually changes, so
            ' setting the same value again leaves a directly assigned flag alone.
            If m_ConnectionLocationType <> value Then
                If value = enumConnectionLocationType.FILESYSTEM Or _
                value = enumConnectionLocationType.VS_SSISProject Or _
                value = enumConnectionLocationType.VS_Solution Then
                    IsFileConnection = True
                Else
                    IsFileConnection = False
                End If
                m_ConnectionLocationType = value
            End If
        End Set
    End Property

    Private m_RemoteServerName As String
    Public Property RemoteServerName() As String
        Get
            Return m_RemoteServerName
        End Get
        Set(ByVal value As String)
            m_RemoteServerName = value
        End Set
    End Property

    Private m_RemoteDrive As String
    Public Property RemoteDrive() As String
        Get
            Return m_RemoteDrive
        End Get
        Set(ByVal value As String)
            m_RemoteDrive = value
        End Set
    End Property

    Private m_RemoteSharedFolder As String
    Public Property RemoteSharedFolder() As String
        Get
            Return m_RemoteSharedFolder
        End Get
        Set(ByVal value As String)
            m_RemoteSharedFolder = value
        End Set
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
            Return _NewConnectionInfo
        End Get
        Set(ByVal value As ConnectionInfo)
            _NewConnectionInfo = value
        End Set
    End Property

#End Region

#Region " Public Methods "
    Public Sub SetConnectionInfo(ByVal sDataSource As String, ByVal sUserName As String, ByVal sPassword As String, ByVal bTrustedConn As Boolean, ByVal sDefaultCatalog As String, Optional ByVal sProvider As String = "")
        DataSource = sDataSource
        UserName = sUserName
        Password = sPassword
        UseWindowsAuthentication = bTrustedConn
        DefaultCatalog = sDefaultCatalog
        ' An empty provider keeps the current Provider, which is "SQLOLEDB" unless changed
        ' earlier.
        If sProvider <> "" Then Provider = sProvider
    End Sub


    Property ConnectionString(Optional ByVal bHidePassword As Boolean = False) As String
        Get
            ' Once a string has been set, it is returned unchanged and bHidePassword has no effect
            ' on it.
            If _ConnectionString <> "" Then Return _ConnectionString
            Return BuildConnectiongString(bHidePassword)
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property

    ''' <summary>
    ''' Shares _ConnectionString with ConnectionString, so setting either property overrides both
    ''' getters.
    ''' </summary>
    Property SqlConnectionString(Optional ByVal bHidePassword As Boolean = False) As String
        Get
            If _ConnectionString <> "" Then Return _ConnectionString
            Return BuildSqlConnectionString(bHidePassword)
        End Get
        Set(ByVal value As String)
            _ConnectionString = value
        End Set
    End Property

    Private Function BuildConnectiongString(Optional ByVal bHidePassword As Boolean = False) As String
        ' Builds a name=value list rather than an OLE DB string, and an empty DataSource becomes
        ' "(local)". For example, with DataSource "srv" and bHidePassword True the output contains
        ' "Password=;".
        If Provider.ToUpper() = "SMOSERVER" Then
            Return "SqlServerName=" & IIf(DataSource <> "", DataSource, "(local)").ToString() & ";UserName=" & UserName & ";Password=" & IIf(bHidePassword, "", Password).ToString() & ";UseWindowsAuthentication=" & IIf(UseWindowsAuthentication = True, "True", "False").ToString() & ";"
        End If
        ' The SMTP string has no "(local)" fallback. An empty DataSource gives "SmtpServer=;".
        If Provider.ToUpper() = "SMTP" Then
            If String.IsNullOrEmpty(ExtendedAttributes) Then
                Return "SmtpServer=" & IIf(DataSource <> "", DataSource, "").ToString() & ";UseWindowsAuthentication=" & IIf(UseWindowsAuthentication = True, "True", "False").ToString() & ";"
            Else
                ' The semicolon test trims first, but the untrimmed text is appended. For example,
                ' with DataSource "mail", Windows auth on and ExtendedAttributes "Port=25", the
                ' result is "SmtpServer=mail;UseWindowsAuthentication=True;Port=25;".
                Return "SmtpServer=" & IIf(DataSource <> "", DataSource, "").ToString() & ";UseWindowsAuthentication=" & _
                        IIf(UseWindowsAuthentication = True, "True", "False").ToString() & ";" & _
                        ExtendedAttributes & IIf(ExtendedAttributes.Trim().EndsWith(";"), "", ";").ToString()
            End If

        End If

        ' SQL login: credentials are embedded, and the password is blanked when bHidePassword is
        ' True. Initial Catalog is left out when DefaultCatalog is empty.
        If Not UseWindowsAuthentication Then
            Return "Provider=" & Provider & ";Data Source=" & IIf(DataSource <> "", DataSource, "(local)").ToString() & _
                   IIf(DefaultCatalog = "", "", ";Initial Catalog=" & DefaultCatalog).ToString() & _
                   ";User Id=" & UserName & _
                   ";Password=" & IIf(bHidePassword, "", Password).ToString()
        End If

        ' Windows authentication. For example, Provider "SQLOLEDB", DataSource "" and
        ' DefaultCatalog "db1" give "Provider=SQLOLEDB;Integrated Security=SSPI;Persist Security
        ' Info=False;Data Source=(local);Initial Catalog=db1".
        Return "Provider=" & Provider & ";" & _
                "Integrated Security=SSPI;" & _
                "Persist Security Info=False;" & _
                "Data Source=" & IIf(DataSource <> "", DataSource, "(local)").ToString() & _
                IIf(DefaultCatalog = "", "", ";Initial Catalog=" & DefaultCatalog).ToString()
    End Function

    ''' <summary>
    ''' Same rules as the OLE DB builder but without a Provider key, which suits SqlClient-style
    ''' connection strings.
    ''' </summary>
    Private Function BuildSqlConnectionString(Optional ByVal bHidePassword As Boolean = False) As String
        If Not UseWindowsAuthentication Then
            Return "Data Source=" & IIf(DataSource <> "", DataSource, "(local)").ToString() & _
                   IIf(DefaultCatalog = "", "", ";Initial Catalog=" & DefaultCatalog).ToString() & _
                   ";User Id=" & UserName & _
                   ";Password=" & IIf(bHidePassword, "", Password).ToString()
        End If

        Return "Integrated Security=SSPI;" & "Persist Security Info=False;" & "Data Source=" & IIf(DataSource <> "", DataSource, "(local)").ToString() & IIf(DefaultCatalog = "", "", ";Initial Catalog=" & DefaultCatalog).ToString()
    End Function

#End Region

#Region " Password 'Hide' methods "

    ''' <summary>
    ''' Runs just before formatter serialization writes the fields. XmlSerializer does not call
    ''' these callbacks, so XML output carries whatever EncryptedPassword already holds.
    ''' </summary>
    <System.Runtime.Serialization.OnSerializing()> _
    Friend Sub SerializedPassword(ByVal input As StreamingContext)
        Try
            ' An empty Password leaves any earlier EncryptedPassword untouched.
            If Not String.IsNullOrEmpty(Me.Password) Then
                Dim machineHash As String = Me.MachineHash
                Me.EncryptedPassword = EncryptString(Me.Password, machineHash)
            End If
        Catch ex As Exception
            ' We just won't write the password, nor keep one encrypted earlier
            Me.EncryptedPassword = Nothing
        End Try
    End Sub

    ' Turn things back around and decrypt the serialized password
    ' back when we land here...
    <System.Runtime.Serialization.OnDeserialized()> _
    Friend Sub DeSerializedPassword(ByVal input As StreamingContext)
        ' Runs after all fields are restored. The key comes from this machine's processor ID, so
        ' text written on a machine with a different ID does not decrypt back to the original; any
        ' exception is swallowed.
        Try
            If Not String.IsNullOrEmpty(Me.EncryptedPassword) Then
                Dim machineHash As String = Me.MachineHash
                Me.Password = DecryptString(Me.EncryptedPassword, machineHash)
            End If
        Catch ex As Exception
            'Do nothing as we just won't read the password
        End Try
    End Sub

    Private _MachineHash As String
    Public ReadOnly Property MachineHash() As String
        Get
            ' The ID is cached after the first non-empty result. An empty result is not cached, so
            ' the processor query runs again on the next read.
            If String.IsNullOrEmpty(_MachineHash) Then _MachineHash = CpuID()
            Return _MachineHash
        End Get
    End Property

    Public Function CpuID() As String
        ' Queries WMI for processors and returns the ProcessorId of the first one listed. The
        ' Using blocks dispose the searcher, collection and object even though Return leaves from
        ' inside the loop.
        Using mc As ManagementObjectSearcher = _
            New ManagementObjectSearcher("SELECT * FROM Win32_Processor")
            Using moc As ManagementObjectCollection = mc.Get()
                For Each mo As ManagementObject In moc
                    Using mo
                        Return mo("ProcessorId").ToString()
                    End Using
                Next
            End Using
        End Using

        ' Reached only when WMI lists no processors. An empty key then makes the DES calls throw,
        ' so SerializedPassword stores Nothing.
        Return ""
    End Function

    ' Returns a base64 string...
    Private Function EncryptString(ByVal value As String, ByVal passkey As String) As String

        Dim key() As Byte = New Byte() {}
        Dim IV() As Byte = New Byte() {18, 52, 86, 120, 144, 171, 205, 239}

        Try

            ' DES takes an 8-byte key, so only the first 8 characters of the passkey are used.
            ' Single-byte UTF-8 characters give exactly 8 bytes; a shorter passkey makes
            ' CreateEncryptor throw.
            key = System.Text.Encoding.UTF8.GetBytes(Left(passkey, 8))
            Dim des As New System.Security.Cryptography.DESCryptoServiceProvider
            Dim inputByteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(value)

            Dim ms As System.IO.MemoryStream = New System.IO.MemoryStream
            Dim cs As System.Security.Cryptography.CryptoStream = New System.Security.Cryptography.CryptoStream(ms, des.CreateEncryptor(key, IV), System.Security.Cryptography.CryptoStreamMode.Write)

            cs.Write(inputByteArray, 0, inputByteArray.Length)
            ' FlushFinalBlock pads and writes the last block; reading ms before this would drop
            ' the tail of the ciphertext.
            cs.FlushFinalBlock()

            Return Convert.ToBase64String(ms.ToArray)

        Catch ex As Exception
            Throw
        End Try
    End Function

    ' Returns a decrypted result string...
    Private Function DecryptString(ByVal value As String, ByVal passkey As String) As String

        Dim key() As Byte = New Byte() {}
        Dim IV() As Byte = New Byte() {18, 52, 86, 120, 144, 171, 205, 239}

        Try

            ' The key and IV must match EncryptString byte for byte, or the padding check in
            ' FlushFinalBlock normally fails.
            key = System.Text.Encoding.UTF8.GetBytes(Left(passkey, 8))
            Dim inputByteArray(value.Length) As Byte
            Dim des As New System.Security.Cryptography.DESCryptoServiceProvider
            ' Throws FormatException if the stored text is not valid base64; the caller's Catch
            ' absorbs it.
            inputByteArray = Convert.FromBase64String(value)

            Dim ms As System.IO.MemoryStream = New System.IO.MemoryStream
            Dim cs As System.Security.Cryptography.CryptoStream = New System.Security.Cryptography.CryptoStream(ms, des.CreateDecryptor(key, IV), System.Security.Cryptography.CryptoStreamMode.Write)

            cs.Write(inputByteArray, 0, inputByteArray.Length)
            cs.FlushFinalBlock()

            Return System.Text.Encoding.UTF8.GetString(ms.ToArray)

        Catch ex As Exception
            Throw
        End Try
    End Function

#End Region

End Class
