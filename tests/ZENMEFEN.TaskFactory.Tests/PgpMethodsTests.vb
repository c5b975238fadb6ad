Imports Org.BouncyCastle.Bcpg.OpenPgp

''' <summary>The PGP task's file encryption and decryption.</summary>
Public Class PgpMethodsTests

    <Fact>
    Public Sub DecryptFile1_RejectsAFileChangedAfterEncryption()
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        Try
            Dim generator = Org.BouncyCastle.Security.GeneratorUtilities.GetKeyPairGenerator("RSA")
            generator.Init(New Org.BouncyCastle.Crypto.KeyGenerationParameters(New Org.BouncyCastle.Security.SecureRandom(), 2048))
            Dim pair = generator.GenerateKeyPair()
            Dim secretPath = Path.Combine(folder, "secring.gpg")
            Dim publicPath = Path.Combine(folder, "pubring.gpg")
            Using secretOut = File.Create(secretPath), publicOut = File.Create(publicPath)
                ZENMEFEN.TaskFactory.PGPTask.PGPMethods.ExportKeyPair(secretOut, publicOut, pair.Public, pair.Private, "Ops", "pw".ToCharArray(), False)
            End Using
            Dim keyIds = ZENMEFEN.TaskFactory.PGPTask.PGPMethods.GetPublicKeysListFromFile(publicPath).Keys.ToList()
            Dim keys = ZENMEFEN.TaskFactory.PGPTask.PGPMethods.ReadPublicKey(publicPath, keyIds)

            ' Random bytes do not compress, so the data stays readable after one byte of it changes.
            Dim data(8191) As Byte
            Call New Random(7).NextBytes(data)
            Dim sourcePath = Path.Combine(folder, "data.bin")
            File.WriteAllBytes(sourcePath, data)
            Dim encryptedPath = Path.Combine(folder, "data.bin.pgp")
            ZENMEFEN.TaskFactory.PGPTask.PGPMethods.EncryptFile1(encryptedPath, sourcePath, keys, False, False, False)
            Dim encrypted = File.ReadAllBytes(encryptedPath)
            encrypted(encrypted.Length \ 2) = encrypted(encrypted.Length \ 2) Xor CByte(1)
            File.WriteAllBytes(encryptedPath, encrypted)

            Assert.Throws(Of PgpException)(
                Sub() ZENMEFEN.TaskFactory.PGPTask.PGPMethods.DecryptFile1(encryptedPath, secretPath, Path.Combine(folder, "out.bin"), "pw", False, Nothing))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

End Class
