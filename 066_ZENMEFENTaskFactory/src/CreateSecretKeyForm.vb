' Generates an RSA key pair and writes it as an OpenPGP secret key and public key to two files,
' each named through an SSIS file connection manager. The two location boxes hold connection
' manager names; their buttons either open the named manager for editing or create a new FILE
' connection through the design-time connection service. The create button validates the inputs,
' generates the keys, builds the user id and hands both streams to PGPMethods.ExportKeyPair. It
' then raises KeysCreated with both names and closes the form.
Imports Org.BouncyCastle.Crypto
Imports Org.BouncyCastle.Security
Imports Org.BouncyCastle.Crypto.Generators
Imports Org.BouncyCastle.Bcpg.OpenPgp
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Design

Public Class CreateSecretKeyForm

    ''' <summary>
    ''' The arguments are the text box contents, which are connection manager names rather than
    ''' resolved file paths.
    ''' </summary>
    Public Event KeysCreated(ByVal privateKeyLocation As String, ByVal publicKeyLocation As String) 'This event with be raised to let the calling class know that the user is done creating keys

    ''' <summary>
    ''' The package's connections, used to look up managers by name and to resolve the key file
    ''' locations.
    ''' </summary>
    Private m_connections As Connections
    ''' <summary>
    ''' Used only in GetFileConMangerName to get the connection service that creates new FILE
    ''' connections.
    ''' </summary>
    Private m_serviceProvider As IServiceProvider
    Dim strPrivateKeyLoc As String = String.Empty
    ''' <summary>
    ''' Opens the editor for a connection manager that is already named in a location box.
    ''' </summary>
    Private connMan As IDtsConnectionService
    Private mLoadType As String
    Private mFileConnectionPath As String
    Public Sub New(ByVal connections As Connections, ByVal serviceProvider As IServiceProvider, ByVal connectionService As IDtsConnectionService)
        Try
            ' Any skinning failure is swallowed so that it cannot stop the form from being built.
            DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName = "Black"
            DevExpress.Skins.SkinManager.EnableFormSkins()
            DevExpress.LookAndFeel.LookAndFeelHelper.ForceDefaultLookAndFeelChanged()
        Catch ex As Exception

        End Try

        ' This call is required by the designer.
        InitializeComponent()

        Try
            Me.m_connections = connections
            Me.connMan = connectionService
            Me.m_serviceProvider = serviceProvider
        Catch ex As Exception
            MessageHandler.ShowErrorMessage(ex.Message, "Error", Me, False)
        End Try


    End Sub

    Private Sub CreateKeysButton_Click(sender As System.Object, e As System.EventArgs) Handles CreateKeysButton.Click
        Try

            ' The checks run in order, and the first failing one shows its message and exits
            ' before any file is created.
            If PrivateKeyLocationTextbox.Text.Trim.Length = 0 Then

                Dim d As DialogResult = MessageBox.Show("Please select a private key location")
                Exit Sub

            End If

            If PublicKeyLocationTextbox.Text.Trim.Length = 0 Then

                Dim d As DialogResult = MessageBox.Show("Please select a public key location")
                Exit Sub

            End If


            If NameTextbox.Text.Trim.Length = 0 Then

                Dim d As DialogResult = MessageBox.Show("Please enter a name for this key")
                Exit Sub

            End If

            ' Emptiness is judged on trimmed text, but the match check and the password passed to
            ' the export use the untrimmed text, so "abc " and "abc" count as different.
            If PasswordTextbox.Text.Trim.Length = 0 OrElse PasswordConfirmTextbox.Text.Trim.Length = 0 Then

                Dim d As DialogResult = MessageBox.Show("Please enter and confirm the password for this key")
                Exit Sub

            End If

            If PasswordTextbox.Text <> PasswordConfirmTextbox.Text Then

                Dim d As DialogResult = MessageBox.Show("The passwords do not match")
                Exit Sub

            End If

            Dim generator As IAsymmetricCipherKeyPairGenerator = GeneratorUtilities.GetKeyPairGenerator("RSA")
            ' The 2048-bit size matches the strength promised in the dialog's help text. 65537 is
            ' the public exponent, and 25 is the certainty used for the prime tests.
            generator.Init(New Org.BouncyCastle.Crypto.Parameters.RsaKeyGenerationParameters(Org.BouncyCastle.Math.BigInteger.ValueOf(65537), New SecureRandom(), 2048, 25))
            Dim kp As AsymmetricCipherKeyPair = generator.GenerateKeyPair()
            ' The parts are joined with no spaces, so a name of "Backup" with a comment of "ops"
            ' gives "Backup(ops)", and any e-mail text is then added inside angle brackets.
            Dim id As String = NameTextbox.Text
            If CommentTextbox.Text.Trim.Length > 0 Then
                id &= "(" & CommentTextbox.Text & ")"
            End If

            If EmailAddressTextbox.Text.Trim.Length > 0 Then
                id &= "<" & EmailAddressTextbox.Text & ">"
            End If

            ' Each box value goes through SharedMethods.GetFileConnectionManager, and File.Create
            ' uses the result as the path, replacing any file already there.
            Dim fsSecret As System.IO.FileStream = System.IO.File.Create(SharedMethods.GetFileConnectionManager(Me.m_connections, PrivateKeyLocationTextbox.Text))
            Dim fsPub As System.IO.Stream = System.IO.File.Create(SharedMethods.GetFileConnectionManager(Me.m_connections, PublicKeyLocationTextbox.Text))
            PGPTask.PGPMethods.ExportKeyPair(fsSecret, fsPub, kp.Public, kp.Private, id, PasswordTextbox.Text.ToCharArray(), True)
            ' Both streams are closed only after the export returns, so the key data is complete
            ' before the success message.
            fsSecret.Close()
            fsPub.Close()
            MessageBox.Show("Your public and private keys have been created. They are now available as connection managers in this package with the name given to them.")
            ' The event fires before Close, so handlers still see the form's values.
            RaiseEvent KeysCreated(PrivateKeyLocationTextbox.Text, PublicKeyLocationTextbox.Text)
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A name that is not in the connections collection makes the indexer throw, and the exception
    ''' text is shown in a message box.
    ''' </summary>
    Private Sub PublicKeyLocationTextbox_ButtonPressed(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles PublicKeyLocationTextbox.ButtonPressed
        Try
            If Me.PublicKeyLocationTextbox.Text.Length > 0 Then
                Me.connMan.EditConnection(Me.m_connections(Me.PublicKeyLocationTextbox.Text))
            Else
                ' An empty string comes back when no connection was created, which leaves the box
                ' empty.
                Me.PublicKeyLocationTextbox.Text = GetFileConMangerName()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try
    End Sub

    Private Sub CreateSecretKeyForm_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load


    End Sub

    Private Sub PrivateKeyLocationTextbox_ButtonPressed(sender As Object, e As DevExpress.XtraEditors.Controls.ButtonPressedEventArgs) Handles PrivateKeyLocationTextbox.ButtonPressed
        Try
            If Me.PrivateKeyLocationTextbox.Text.Length > 0 Then
                ' The edit result is not used, and the box keeps its current name.
                Dim d As Boolean = Me.connMan.EditConnection(Me.m_connections(Me.PrivateKeyLocationTextbox.Text))
            Else
                Me.PrivateKeyLocationTextbox.Text = GetFileConMangerName()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' The FileUsageType property value is converted to text and parsed case-insensitively into the
    ''' enum, so a missing manager or property raises an exception to the caller.
    ''' </summary>
    Protected Function GetUsageType(ByVal managerName As String, ByVal mConnections As Connections) As DTSFileConnectionUsageType
        Dim mgr As ConnectionManager = mConnections(managerName)
        Dim value As Object = mgr.Properties("FileUsageType").GetValue(mgr)
        Return DirectCast([Enum].Parse(GetType(DTSFileConnectionUsageType), value.ToString(), True), DTSFileConnectionUsageType)
    End Function

#Region "Get File ConnectionString"
    ''' <summary>
    ''' The connection type is always "FILE", so the length check always passes. The service's
    ''' CreateConnection result is used, and only its first entry is checked.
    ''' </summary>
    Private Function GetFileConMangerName() As String

        Dim connectionType As String = String.Empty
        connectionType = "FILE"

        If connectionType.Length > 0 Then
            Dim connSvc As IDtsConnectionService = TryCast(Me.m_serviceProvider.GetService(GetType(IDtsConnectionService)), IDtsConnectionService)

            If Not connSvc Is Nothing Then
                Dim connections As System.Collections.ArrayList = connSvc.CreateConnection(connectionType)
                If connections.Count > 0 Then


                    Dim addedCm As ConnectionManager = TryCast(connections(0), ConnectionManager)

                    If Not addedCm Is Nothing Then
                        ' Both FileExists and CreateFile are accepted. Any other usage type
                        ' throws, and the calling button handler shows the message.
                        If Me.GetUsageType(addedCm.Name, m_connections) = DTSFileConnectionUsageType.FileExists OrElse Me.GetUsageType(addedCm.Name, m_connections) = DTSFileConnectionUsageType.CreateFile Then
                            Return addedCm.Name
                        Else
                            Throw New Exception("Please select a file connection manager with a usage type of File Exists.")
                        End If
                    End If
                End If
            End If
        End If

        ' This is reached when the service is unavailable, nothing was created, or the first entry
        ' is not a ConnectionManager.
        Return String.Empty

    End Function
#End Region

End Class
