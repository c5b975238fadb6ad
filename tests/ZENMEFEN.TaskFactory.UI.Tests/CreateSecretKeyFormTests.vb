Imports Org.BouncyCastle.Bcpg.OpenPgp

''' <summary>The PGP editor's key generator: writes a new key pair to two file connection managers.</summary>
Public Class CreateSecretKeyFormTests

    <Fact>
    Public Sub GenerateKeysWritesA2048BitKeyPair()
        Dim folder = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        Try
            Dim package As New Package()
            For Each name In {"secring.asc", "pubring.asc"}
                Dim file = package.Connections.Add("FILE")
                file.Name = name
                file.ConnectionString = IO.Path.Combine(folder, name)
            Next
            Dim form As New ZENMEFEN.TaskFactory.CreateSecretKeyForm(package.Connections, New EditorTests.Services(package), Nothing)
            Dim messages As String = Nothing

            EditorTests.Run(Function() form.ShowDialog() = DialogResult.OK,
                Sub(shown)
                    EditorTests.Find(Of DevExpress.XtraEditors.ButtonEdit)(shown, "PrivateKeyLocationTextbox").Text = "secring.asc"
                    EditorTests.Find(Of DevExpress.XtraEditors.ButtonEdit)(shown, "PublicKeyLocationTextbox").Text = "pubring.asc"
                    EditorTests.Find(Of DevExpress.XtraEditors.TextEdit)(shown, "NameTextbox").Text = "Ops"
                    EditorTests.Find(Of DevExpress.XtraEditors.TextEdit)(shown, "PasswordTextbox").Text = "pw"
                    EditorTests.Find(Of DevExpress.XtraEditors.TextEdit)(shown, "PasswordConfirmTextbox").Text = "pw"
                    EditorTests.Find(Of DevExpress.XtraEditors.SimpleButton)(shown, "CreateKeysButton").PerformClick()
                End Sub, messages, GetType(ZENMEFEN.TaskFactory.CreateSecretKeyForm))

            Using keyIn = PgpUtilities.GetDecoderStream(IO.File.OpenRead(IO.Path.Combine(folder, "pubring.asc")))
                Dim key = New PgpPublicKeyRing(keyIn).GetPublicKey()
                Assert.Equal(2048, key.BitStrength)
            End Using
        Finally
            IO.Directory.Delete(folder, True)
        End Try
    End Sub

End Class
