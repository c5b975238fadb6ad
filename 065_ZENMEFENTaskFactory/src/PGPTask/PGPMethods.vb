Namespace PGPTask
''' <summary>
''' Shared helpers over BouncyCastle OpenPGP for key export and lookup, file encryption, decryption,
''' signing and signature checks. Every member is Shared and the class has no fields, so no state is
''' kept between calls; key material is read from key ring files or streams on each call.
''' </summary>
Public Class PGPMethods
    ''' <summary>
    ''' Builds a passphrase-protected secret key from the given key pair and identity, then writes
    ''' the secret key to secretOut and its public part to publicOut. With armor set, each output
    ''' gets its own armored wrapper.
    ''' </summary>
    Public Shared Sub ExportKeyPair(ByVal secretOut As System.IO.Stream, ByVal publicOut As System.IO.Stream, ByVal publicKey As Org.BouncyCastle.Crypto.AsymmetricKeyParameter, ByVal privateKey As Org.BouncyCastle.Crypto.AsymmetricKeyParameter, ByVal identity As String, ByVal passPhrase As Char(), ByVal armor As Boolean)
        If armor Then
            ' Reassigning the ByVal parameter changes only the local reference, so the caller's
            ' variable still points at the unwrapped stream.
            secretOut = New Org.BouncyCastle.Bcpg.ArmoredOutputStream(secretOut)
        End If


        ' The creation time is UtcNow, and an OpenPGP key ID is derived from the public key packet
        ' including its creation time. Exporting the same key pair twice therefore gives two
        ' different key IDs. The private part is locked under passPhrase with Cast5, and both
        ' subpacket arguments are Nothing.
        Dim secretKey As New Org.BouncyCastle.Bcpg.OpenPgp.PgpSecretKey(Org.BouncyCastle.Bcpg.OpenPgp.PgpSignature.DefaultCertification, Org.BouncyCastle.Bcpg.PublicKeyAlgorithmTag.RsaGeneral, publicKey, privateKey, DateTime.UtcNow, _
            identity, Org.BouncyCastle.Bcpg.SymmetricKeyAlgorithmTag.Cast5, passPhrase, Nothing, Nothing, New Org.BouncyCastle.Security.SecureRandom())

        ' The secret key packet goes out first; it embeds the public key as well.
        secretKey.Encode(secretOut)

        If armor Then
            ' The secret armored wrapper is closed before the public one is created, so its footer
            ' ends the first block. With armor off, neither stream is closed here, and the caller
            ' handles both.
            secretOut.Close()
            publicOut = New Org.BouncyCastle.Bcpg.ArmoredOutputStream(publicOut)
        End If

        ' Only the public half of the key built above is written, so both outputs carry the same
        ' key ID.
        secretKey.PublicKey.Encode(publicOut)

        If armor Then
            publicOut.Close()
        End If
    End Sub

    ''' <summary>
    ''' Returns a display name for a public-key algorithm tag. Any tag without its own Case returns
    ''' "unknown".
    ''' </summary>
    Public Shared Function GetAlgorithm(ByVal algId As Org.BouncyCastle.Bcpg.PublicKeyAlgorithmTag) As String
        Select Case algId
            Case Org.BouncyCastle.Bcpg.PublicKeyAlgorithmTag.RsaGeneral
                Return "RsaGeneral"
            Case Org.BouncyCastle.Bcpg.PublicKeyAlgorithmTag.RsaEncrypt
                Return "RsaEncrypt"
            Case Org.BouncyCastle.Bcpg.PublicKeyAlgorithmTag.RsaSign
                Return "RsaSign"
            Case Org.BouncyCastle.Bcpg.PublicKeyAlgorithmTag.ElGamalEncrypt
                Return "ElGamalEncrypt"
            Case Org.BouncyCastle.Bcpg.PublicKeyAlgorithmTag.Dsa
                Return "DSA"
            Case Org.BouncyCastle.Bcpg.PublicKeyAlgorithmTag.EC
                Return "EC"
            Case Org.BouncyCastle.Bcpg.PublicKeyAlgorithmTag.ECDsa
                Return "ECDSA"
            Case Org.BouncyCastle.Bcpg.PublicKeyAlgorithmTag.ElGamalGeneral
                Return "ElGamalGeneral"
            Case Org.BouncyCastle.Bcpg.PublicKeyAlgorithmTag.DiffieHellman
                Return "DiffieHellman"
            Case Else
                Return "unknown"
        End Select
    End Function

    ''' <summary>
    ''' Opens the key file and accepts armored or binary input through GetDecoderStream. It parses
    ''' the content as a secret key ring bundle and looks up keyId. The key returned is still locked
    ''' by its passphrase. Nothing comes back when the bundle has no such key, and
    ''' CreateSignatureFile checks for that.
    ''' </summary>
    Public Shared Function GetSecretKey(ByVal pathToKeysFile As String, ByVal keyId As Long) As Org.BouncyCastle.Bcpg.OpenPgp.PgpSecretKey
        Dim keyIn As System.IO.Stream = Nothing
        Dim secretKey As Org.BouncyCastle.Bcpg.OpenPgp.PgpSecretKey
        Try
            keyIn = System.IO.File.OpenRead(pathToKeysFile)

            keyIn = Org.BouncyCastle.Bcpg.OpenPgp.PgpUtilities.GetDecoderStream(keyIn)
            Dim secretKeyRing As New Org.BouncyCastle.Bcpg.OpenPgp.PgpSecretKeyRingBundle(keyIn)
            secretKey = secretKeyRing.GetSecretKey(keyId)

            Return secretKey
        Catch ex As Exception
            Throw
        Finally
            ' keyIn holds the decoder wrapper once it has been reassigned, and otherwise the raw
            ' file stream, so whichever layer exists gets closed.
            If keyIn IsNot Nothing Then
                keyIn.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns every public key in the file, master or subkey, across all rings, whose KeyId
    ''' appears in ids. The result follows file order, not the order of ids. IDs that are not found
    ''' are simply absent, and an empty ids list gives an empty result.
    ''' </summary>
    Public Shared Function ReadPublicKey(ByVal pathToKeysFile As String, ByVal ids As List(Of Long)) As List(Of Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKey)
        Dim keyIn As System.IO.Stream = Nothing
        Try
            keyIn = System.IO.File.OpenRead(pathToKeysFile)

            Dim returnList As New List(Of Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKey)
            keyIn = Org.BouncyCastle.Bcpg.OpenPgp.PgpUtilities.GetDecoderStream(keyIn)
            Dim pgpPub = New Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKeyRingBundle(keyIn)

            For Each keyRing As Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKeyRing In pgpPub.GetKeyRings()
                For Each key As Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKey In keyRing.GetPublicKeys()
                    ' List.Contains scans ids linearly for each key in the file.
                    If ids.Contains(key.KeyId) Then
                        returnList.Add(key)
                    End If
                Next
            Next
            Return returnList
        Catch ex As Exception
            Throw
        Finally
            If keyIn IsNot Nothing Then
                keyIn.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Looks up keyId in an already parsed bundle and unlocks it with pass. It returns Nothing when
    ''' the key is absent, which lets DecryptFile move on to the next encrypted-data entry.
    ''' </summary>
    Public Shared Function FindSecretKey(ByVal pgpSec As Org.BouncyCastle.Bcpg.OpenPgp.PgpSecretKeyRingBundle, ByVal keyId As Long, ByVal pass() As Char) As Org.BouncyCastle.Bcpg.OpenPgp.PgpPrivateKey
        Dim pgpSecKey As Org.BouncyCastle.Bcpg.OpenPgp.PgpSecretKey = pgpSec.GetSecretKey(keyId)

        If pgpSecKey Is Nothing Then
            Return Nothing
        End If

        Return pgpSecKey.ExtractPrivateKey(pass)
    End Function


    ''' <summary>
    ''' Decrypts a file that was encrypted either to a secret key from decryptionKeysPath or with a
    ''' password, and writes the plaintext to destinationFile. When asked, it also checks a one-pass
    ''' signature against keys in publicKeyPath. The password serves both as the secret-key
    ''' passphrase and as the password for password-encrypted entries. An empty decryptionKeysPath
    ''' works only if a password entry is reached before any public-key entry.
    ''' </summary>
    Public Shared Sub DecryptFile1(ByVal fileToDecryptPath As String, ByVal decryptionKeysPath As String, ByVal destinationFile As String, ByVal password As String, ByVal verifyStream As Boolean, ByVal publicKeyPath As String)
        Dim pgpSec As Org.BouncyCastle.Bcpg.OpenPgp.PgpSecretKeyRingBundle = Nothing
        If Not String.IsNullOrEmpty(decryptionKeysPath) Then
            ' The key file is closed as soon as the bundle is built; the bundle keeps the parsed
            ' keys.
            Using keyIn As IO.Stream = Org.BouncyCastle.Bcpg.OpenPgp.PgpUtilities.GetDecoderStream(System.IO.File.OpenRead(decryptionKeysPath))
                pgpSec = New Org.BouncyCastle.Bcpg.OpenPgp.PgpSecretKeyRingBundle(keyIn)
            End Using
        End If

        ' GetInputStream wraps the file only if it cannot seek, and GetDecoderStream then strips
        ' ASCII armor when present.
        Using inStream As IO.Stream = Org.BouncyCastle.Bcpg.OpenPgp.PgpUtilities.GetDecoderStream(GetInputStream(System.IO.File.OpenRead(fileToDecryptPath)))
            Dim oi As Org.BouncyCastle.Bcpg.OpenPgp.PgpObjectFactory = New Org.BouncyCastle.Bcpg.OpenPgp.PgpObjectFactory(inStream)
            Dim pgpObject As Org.BouncyCastle.Bcpg.OpenPgp.PgpObject = oi.NextPgpObject()
            ' Empty input yields no object at all and is rejected here.
            If pgpObject Is Nothing Then
                Throw New Exception("Source is invalid")
            End If
            'do the decryption here
            Dim pgpEncryptedDataList As Org.BouncyCastle.Bcpg.OpenPgp.PgpEncryptedDataList = If(TypeOf pgpObject Is Org.BouncyCastle.Bcpg.OpenPgp.PgpEncryptedDataList, DirectCast(pgpObject, Org.BouncyCastle.Bcpg.OpenPgp.PgpEncryptedDataList), DirectCast(oi.NextPgpObject(), Org.BouncyCastle.Bcpg.OpenPgp.PgpEncryptedDataList))
            'Now add the code to decrypt the .PGP file
            Dim encryptedData As Org.BouncyCastle.Bcpg.OpenPgp.PgpEncryptedData = Nothing
            ' The encrypted list comes from the first object or, when another packet such as a
            ' marker precedes it, from the second; any other type there fails the DirectCast.
            ' GetDecryptedStream returns the opened entry through the ByRef encryptedData, which
            ' the integrity check needs after the copy.
            oi = New Org.BouncyCastle.Bcpg.OpenPgp.PgpObjectFactory(GetDecryptedStream(pgpEncryptedDataList, pgpSec, password, encryptedData))
            pgpObject = oi.NextPgpObject()
            ' Compressed data is unwrapped by reading its inner objects with a new factory. Only
            ' one level of compression is handled.
            If TypeOf pgpObject Is Org.BouncyCastle.Bcpg.OpenPgp.PgpCompressedData Then
                Dim compressedData As Org.BouncyCastle.Bcpg.OpenPgp.PgpCompressedData = DirectCast(pgpObject, Org.BouncyCastle.Bcpg.OpenPgp.PgpCompressedData)
                oi = New Org.BouncyCastle.Bcpg.OpenPgp.PgpObjectFactory(compressedData.GetDataStream())
                pgpObject = oi.NextPgpObject()
            End If

            Dim sig As Org.BouncyCastle.Bcpg.OpenPgp.PgpOnePassSignature = Nothing
            ' In signed messages, a one-pass signature list comes before the literal data. It is
            ' always stepped over, but it is turned into a verifier only when verifyStream is set.
            If TypeOf pgpObject Is Org.BouncyCastle.Bcpg.OpenPgp.PgpOnePassSignatureList Then
                If verifyStream Then
                    sig = VerifySignature1(publicKeyPath, DirectCast(pgpObject, Org.BouncyCastle.Bcpg.OpenPgp.PgpOnePassSignatureList))
                End If
                pgpObject = oi.NextPgpObject()
            End If

            ' Any other packets before the literal data are skipped. Running out of objects means
            ' the message has no plaintext.
            While pgpObject IsNot Nothing AndAlso Not TypeOf pgpObject Is Org.BouncyCastle.Bcpg.OpenPgp.PgpLiteralData
                pgpObject = oi.NextPgpObject()
            End While
            If pgpObject Is Nothing Then
                Throw New Exception("literal data error")
            End If
            Dim d As Org.BouncyCastle.Bcpg.OpenPgp.PgpLiteralData = DirectCast(pgpObject, Org.BouncyCastle.Bcpg.OpenPgp.PgpLiteralData)
            Dim unc As IO.Stream = d.GetInputStream()

            If verifyStream Then
                ' The plaintext stream is wrapped together with the factory and the one-pass
                ' signature prepared earlier. The factory is positioned after the literal data,
                ' which is where a one-pass signed message keeps its signature packets.
                unc = New SignatureVerifyStream(unc, oi, sig)
            End If
            Dim destination As IO.Stream = Nothing
            Try
                ' An existing destination is deleted before it is recreated.
                If System.IO.File.Exists(destinationFile) = True Then System.IO.File.Delete(destinationFile)
                destination = System.IO.File.Create(destinationFile)
                If destination Is Nothing Then Throw New Exception("Invalid target file")
                ' PipeAll reads unc to its end, so any wrapping stream and the integrity check
                ' below see all of the data.
                Org.BouncyCastle.Utilities.IO.Streams.PipeAll(unc, destination)
            Catch ex As Exception
                Throw
            Finally
                If destination IsNot Nothing Then
                    destination.Flush()
                    destination.Close()
                End If
            End Try
            ' The modification detection code can be checked only after the decrypted data has
            ' been read to the end. The destination file has therefore already been fully written
            ' when this throws. Entries without integrity protection skip the check.
            If encryptedData.IsIntegrityProtected() AndAlso Not encryptedData.Verify() Then
                Throw New Org.BouncyCastle.Bcpg.OpenPgp.PgpException("message failed integrity check")
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Loads the public key ring bundle from publicKeyPath and picks the first one-pass signature
    ''' whose signer key ID is in it, then initializes that signature for verification. An empty
    ''' list, or a list with no matching key, throws. The returned signature still has to be fed the
    ''' literal data and compared with the trailing signature packet.
    ''' </summary>
    Private Shared Function VerifySignature1(ByVal publicKeyPath As String, ByVal signatureList As Org.BouncyCastle.Bcpg.OpenPgp.PgpOnePassSignatureList) As Org.BouncyCastle.Bcpg.OpenPgp.PgpOnePassSignature
        Dim sig As Org.BouncyCastle.Bcpg.OpenPgp.PgpOnePassSignature = Nothing
        Using keySin As IO.Stream = Org.BouncyCastle.Bcpg.OpenPgp.PgpUtilities.GetDecoderStream(System.IO.File.OpenRead(publicKeyPath))
            Dim pgpRing As New Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKeyRingBundle(keySin)
            Dim signedKey As Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKey = Nothing
            For pointer As Integer = 0 To signatureList.Count - 1
                sig = signatureList(pointer)
                signedKey = pgpRing.GetPublicKey(sig.KeyId)
                If signedKey IsNot Nothing Then
                    Exit For
                End If
            Next

            If signedKey Is Nothing Then
                Throw New Exception("Could not find signature")
            End If

            sig.InitVerify(signedKey)
        End Using

        Return sig
    End Function


    ''' <summary>
    ''' Walks the encrypted-data entries in order and opens the first one it can. That is either a
    ''' public-key entry whose key ID is in pgpSec and whose private key extracts with password, or
    ''' any password-encrypted entry. password must not be Nothing, because it is converted to
    ''' characters before the loop, even for messages that use only keys.
    ''' </summary>
    Private Shared Function GetDecryptedStream(ByVal pgpEncryptedDataList As Org.BouncyCastle.Bcpg.OpenPgp.PgpEncryptedDataList, ByVal pgpSec As Org.BouncyCastle.Bcpg.OpenPgp.PgpSecretKeyRingBundle, ByVal password As String, ByRef encryptedData As Org.BouncyCastle.Bcpg.OpenPgp.PgpEncryptedData) As IO.Stream
        Dim clear As IO.Stream = Nothing
        Dim passphrase As Char() = password.ToCharArray()
        For Each data As Org.BouncyCastle.Bcpg.OpenPgp.PgpEncryptedData In pgpEncryptedDataList.GetEncryptedDataObjects()
            If TypeOf data Is Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKeyEncryptedData Then
                Dim publicKeyData As Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKeyEncryptedData = DirectCast(data, Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKeyEncryptedData)
                ' A public-key entry met when no secret ring was loaded stops the search with an
                ' exception instead of being skipped.
                If pgpSec Is Nothing Then Throw New Exception("Invalid Secret Key Ring")
                Dim key As Org.BouncyCastle.Bcpg.OpenPgp.PgpSecretKey = pgpSec.GetSecretKey(publicKeyData.KeyId)
                ' Entries for other recipients are skipped; a message encrypted to several keys
                ' lists one entry per recipient.
                If key Is Nothing Then
                    Continue For
                End If
                'find the private key based on ID
                Dim privateKey As Org.BouncyCastle.Bcpg.OpenPgp.PgpPrivateKey
                privateKey = key.ExtractPrivateKey(passphrase)
                ' A Nothing result from ExtractPrivateKey also moves on to the next entry.
                If privateKey Is Nothing Then
                    Continue For
                End If
                clear = publicKeyData.GetDataStream(privateKey)
                encryptedData = publicKeyData
                Exit For
            ElseIf TypeOf data Is Org.BouncyCastle.Bcpg.OpenPgp.PgpPbeEncryptedData Then
                ' The first password entry ends the search, so public-key entries listed after it
                ' are never tried.
                clear = DirectCast(data, Org.BouncyCastle.Bcpg.OpenPgp.PgpPbeEncryptedData).GetDataStream(passphrase)
                encryptedData = data
                Exit For
            End If
        Next
        ' Reached when every entry was skipped, including when the list is empty.
        If clear Is Nothing Then
            Throw New Exception("Secret key not found")
        End If
        Return clear
    End Function

    ''' <summary>
    ''' Decrypts a public-key encrypted message from inputStream using a secret key ring read from
    ''' keyIn. It writes the contents to the file name stored in the literal packet, stripped of
    ''' directories, and so relative to the current directory. defaultFileName is used when the
    ''' stored name is empty. Signed messages are rejected rather than verified, and integrity
    ''' results are written to standard error.
    ''' </summary>
    Public Shared Sub DecryptFile(ByVal inputStream As IO.Stream, ByVal keyIn As IO.Stream, ByVal passwd() As Char, ByVal defaultFileName As String)
        ' The decoder wraps only the local parameter; the caller's variable still refers to the
        ' original stream.
        inputStream = Org.BouncyCastle.Bcpg.OpenPgp.PgpUtilities.GetDecoderStream(inputStream)

        Try
            Dim pgpF As New Org.BouncyCastle.Bcpg.OpenPgp.PgpObjectFactory(inputStream)

            Dim enc As Org.BouncyCastle.Bcpg.OpenPgp.PgpEncryptedDataList
            Dim o As Org.BouncyCastle.Bcpg.OpenPgp.PgpObject = pgpF.NextPgpObject()

            If o Is Nothing Then
                Throw New Exception("File to decrypt is invalid.")
            End If

            ' As in DecryptFile1, a leading object that is not the encrypted list is passed over
            ' and the next object is cast.
            If TypeOf o Is Org.BouncyCastle.Bcpg.OpenPgp.PgpEncryptedDataList Then
                enc = DirectCast(o, Org.BouncyCastle.Bcpg.OpenPgp.PgpEncryptedDataList)
            Else
                enc = DirectCast(pgpF.NextPgpObject(), Org.BouncyCastle.Bcpg.OpenPgp.PgpEncryptedDataList)
            End If

            Dim key As Org.BouncyCastle.Bcpg.OpenPgp.PgpPrivateKey = Nothing
            Dim pbe As Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKeyEncryptedData = Nothing
            ' keyIn is decoded too, so it may be armored or binary. The whole bundle is parsed
            ' before any entry is tried.
            Dim pgpSec As Org.BouncyCastle.Bcpg.OpenPgp.PgpSecretKeyRingBundle = New Org.BouncyCastle.Bcpg.OpenPgp.PgpSecretKeyRingBundle(Org.BouncyCastle.Bcpg.OpenPgp.PgpUtilities.GetDecoderStream(keyIn))

            ' pbe is declared outside the loop, so after Exit For it still holds the entry whose
            ' key was found, and that entry is opened below. Each entry is taken as public-key
            ' encrypted.
            For Each pbe In enc.GetEncryptedDataObjects()
                key = FindSecretKey(pgpSec, pbe.KeyId, passwd)

                If key IsNot Nothing Then
                    Exit For
                End If
            Next


            ' Also reached when the list is empty or no entry's key could be found and unlocked.
            If key Is Nothing Then
                Throw New ArgumentException("secret key for message not found.")
            End If

            Dim clear As IO.Stream = pbe.GetDataStream(key)

            Dim pgpFact As Org.BouncyCastle.Bcpg.OpenPgp.PgpObjectFactory = New Org.BouncyCastle.Bcpg.OpenPgp.PgpObjectFactory(clear)
            Dim message As Org.BouncyCastle.Bcpg.OpenPgp.PgpObject = pgpFact.NextPgpObject()

            If TypeOf message Is Org.BouncyCastle.Bcpg.OpenPgp.PgpCompressedData Then
                Dim cData As Org.BouncyCastle.Bcpg.OpenPgp.PgpCompressedData = DirectCast(message, Org.BouncyCastle.Bcpg.OpenPgp.PgpCompressedData)
                pgpFact = New Org.BouncyCastle.Bcpg.OpenPgp.PgpObjectFactory(cData.GetDataStream())
                message = pgpFact.NextPgpObject()
            End If

            If TypeOf message Is Org.BouncyCastle.Bcpg.OpenPgp.PgpLiteralData Then
                Dim ld As Org.BouncyCastle.Bcpg.OpenPgp.PgpLiteralData = DirectCast(message, Org.BouncyCastle.Bcpg.OpenPgp.PgpLiteralData)
                ' Path.GetFileName keeps only the last segment, so a stored name such as
                ' dir/report.txt is written as report.txt.
                Dim outFileName As String = System.IO.Path.GetFileName(ld.FileName)

                If String.IsNullOrEmpty(outFileName) Then
                    outFileName = defaultFileName
                End If

                Dim fOut As IO.Stream = System.IO.File.Create(outFileName)
                Try
                    Org.BouncyCastle.Utilities.IO.Streams.PipeAll(ld.GetInputStream(), fOut)
                Finally
                    ' Closing in Finally releases the output file even when the copy fails
                    ' partway, which leaves a partial file.
                    fOut.Close()
                End Try
            ElseIf TypeOf message Is Org.BouncyCastle.Bcpg.OpenPgp.PgpOnePassSignatureList Then
                Throw New Org.BouncyCastle.Bcpg.OpenPgp.PgpException("encrypted message contains a signed message - not literal data.")
            Else
                Throw New Org.BouncyCastle.Bcpg.OpenPgp.PgpException("message is not a simple encrypted file - type unknown.")
            End If

            ' Verify is meaningful only after the plaintext has been read to the end, so it
            ' follows the full copy above.
            If pbe.IsIntegrityProtected() Then
                If Not pbe.Verify() Then
                    Console.Error.WriteLine("message failed integrity check")
                    Throw New Org.BouncyCastle.Bcpg.OpenPgp.PgpException("message failed integrity check")
                Else
                    Console.Error.WriteLine("message integrity check passed")
                End If
            Else
                Console.Error.WriteLine("no message integrity check")
            End If
        Catch e As Org.BouncyCastle.Bcpg.OpenPgp.PgpException
            Console.Error.WriteLine(e)
            Dim underlyingException As Exception = e.InnerException

            If underlyingException IsNot Nothing Then
                Console.Error.WriteLine(underlyingException.Message)
                Console.Error.WriteLine(underlyingException.StackTrace)
            End If
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Encrypts inputFileName for every key in encKey into a new file at destinationFileLocation.
    ''' The layers are the file, optional armor, Cast5 encryption, Zip compression, and a binary
    ''' literal packet that records the input file's name and time. File.Create overwrites any
    ''' existing destination.
    ''' </summary>
    Public Shared Sub EncryptFile(ByVal destinationFileLocation As String, ByVal inputFileName As String, ByVal encKey As List(Of Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKey), ByVal armor As Boolean, ByVal withIntegrityCheck As Boolean)

        Dim outputFile As IO.Stream = Nothing
        Dim outStream As IO.Stream = Nothing

        ' The file is created before the Try, so a failure here leaves nothing open to close.
        outputFile = System.IO.File.Create(destinationFileLocation)

        If armor Then
            outStream = New Org.BouncyCastle.Bcpg.ArmoredOutputStream(outputFile)
        Else
            outStream = outputFile
        End If
        Try

            Dim encryptor As New Org.BouncyCastle.Bcpg.OpenPgp.PgpEncryptedDataGenerator(Org.BouncyCastle.Bcpg.SymmetricKeyAlgorithmTag.Cast5, withIntegrityCheck, New Org.BouncyCastle.Security.SecureRandom())
            For Each encKey1 As Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKey In encKey
                ' One session-key entry is added per recipient key, and any one of those keys can
                ' decrypt the result.
                encryptor.AddMethod(encKey1)
            Next

            ' Passing a buffer instead of a length makes the generator write partial-length
            ' packets, so the total size need not be known in advance. New Byte(65535) allocates
            ' 65536 bytes, because VB array bounds are inclusive.
            Dim cPipedStream = encryptor.Open(outStream, New Byte(65535) {})
            Dim compressor = New Org.BouncyCastle.Bcpg.OpenPgp.PgpCompressedDataGenerator(Org.BouncyCastle.Bcpg.CompressionAlgorithmTag.Zip)

            Org.BouncyCastle.Bcpg.OpenPgp.PgpUtilities.WriteFileToLiteralData(compressor.Open(cPipedStream), Org.BouncyCastle.Bcpg.OpenPgp.PgpLiteralData.Binary, New IO.FileInfo(inputFileName), New Byte(65535) {})
            ' Closing runs inner to outer. The compressor flushes its last block into the
            ' encryption stream before that stream finishes and closes.
            compressor.Close()
            cPipedStream.Close()
        Catch ex As Org.BouncyCastle.Bcpg.OpenPgp.PgpException
            Throw
        Finally
            ' The armored wrapper is closed only if it was created. With armor off, outStream is
            ' outputFile, which is closed once below.
            If armor Then
                outStream.Close()
            End If
            outputFile.Close()
        End Try


    End Sub

    ''' <summary>
    ''' Encrypts inputFileName for encKeys into outputFileName with Aes256 and an integrity packet,
    ''' compressed with Zip and optionally armored. With createAsPgp2 it uses Cast5 and old-format
    ''' packets instead; that generator constructor takes no integrity flag, so no integrity packet
    ''' is written. With isSourceSigned, the input is read as an existing signed OpenPGP message and
    ''' its packets are copied inside the new encryption.
    ''' </summary>
    Public Shared Sub EncryptFile1(ByVal outputFileName As String, ByVal inputFileName As String, ByVal encKeys As List(Of Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKey), ByVal asciiOutput As Boolean, ByVal createAsPgp2 As Boolean, ByVal isSourceSigned As Boolean)
        Dim inStream As IO.FileStream = Nothing
        Dim armoredOutputStream As Org.BouncyCastle.Bcpg.ArmoredOutputStream = Nothing
        Dim outStream As IO.Stream = Nothing
        Dim pgpEncryptedDataGenerator As New Org.BouncyCastle.Bcpg.OpenPgp.PgpEncryptedDataGenerator(Org.BouncyCastle.Bcpg.SymmetricKeyAlgorithmTag.Aes256, True, New Org.BouncyCastle.Security.SecureRandom())
        Dim pgpLiteralDataGenerator As New Org.BouncyCastle.Bcpg.OpenPgp.PgpLiteralDataGenerator()
        If createAsPgp2 = True Then
            ' Both generators are replaced, so the literal packets also use the old format in this
            ' mode.
            pgpEncryptedDataGenerator = New Org.BouncyCastle.Bcpg.OpenPgp.PgpEncryptedDataGenerator(Org.BouncyCastle.Bcpg.SymmetricKeyAlgorithmTag.Cast5, New Org.BouncyCastle.Security.SecureRandom(), True)
            pgpLiteralDataGenerator = New Org.BouncyCastle.Bcpg.OpenPgp.PgpLiteralDataGenerator(True)
        End If

        For Each pgPKey As Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKey In encKeys
            pgpEncryptedDataGenerator.AddMethod(pgPKey)
        Next

        Dim pgpCompressedDataGenerator As New Org.BouncyCastle.Bcpg.OpenPgp.PgpCompressedDataGenerator(Org.BouncyCastle.Bcpg.CompressionAlgorithmTag.Zip)

        Try
            inStream = System.IO.File.OpenRead(inputFileName)
            ' The output is deleted and recreated before anything is written to it, so a later
            ' failure leaves a partial or empty file.
            If System.IO.File.Exists(outputFileName) Then System.IO.File.Delete(outputFileName)
            outStream = System.IO.File.Create(outputFileName)

            Dim asciiStream As IO.Stream = Nothing
            If asciiOutput Then
                armoredOutputStream = New Org.BouncyCastle.Bcpg.ArmoredOutputStream(outStream)
                ' Adds a header line to the armor block; armor headers do not take part in
                ' decryption.
                armoredOutputStream.SetHeader("Comments", "Created Using PGP Task - http://www.vendor.example")
                asciiStream = armoredOutputStream
            Else
                asciiStream = outStream
            End If

            ' Each Open wraps the previous stream. Data written to asciiStream passes through
            ' compression, then encryption, then optional armor, and then reaches the file.
            asciiStream = pgpEncryptedDataGenerator.Open(asciiStream, New Byte(65535) {})
            asciiStream = pgpCompressedDataGenerator.Open(asciiStream)
            Dim finfo As IO.FileInfo
            ' An unsigned source becomes a single literal packet carrying the file's name and last
            ' write time.
            If Not isSourceSigned Then
                finfo = New IO.FileInfo(inputFileName)


                ' Disposing the literal stream ends the literal packet before the generators are
                ' closed in Finally.
                Using os As IO.Stream = pgpLiteralDataGenerator.Open(asciiStream, Org.BouncyCastle.Bcpg.OpenPgp.PgpLiteralData.Binary, finfo.Name, finfo.LastWriteTime, New Byte(65535) {})
                    Org.BouncyCastle.Utilities.IO.Streams.PipeAll(inStream, os)
                End Using
            Else
                ' The signed source is parsed as OpenPGP, armored or not. Its one-pass signatures,
                ' literal data and signatures are encoded again, in order, into the compressed
                ' stream, so the signature structure survives without re-signing.
                Dim pgpFact = New Org.BouncyCastle.Bcpg.OpenPgp.PgpObjectFactory(Org.BouncyCastle.Bcpg.OpenPgp.PgpUtilities.GetDecoderStream(GetInputStream(inStream)))
                Dim pgpObject As Org.BouncyCastle.Bcpg.OpenPgp.PgpObject = pgpFact.NextPgpObject()
                While pgpObject IsNot Nothing
                    If TypeOf pgpObject Is Org.BouncyCastle.Bcpg.OpenPgp.PgpCompressedData Then
                        Dim cData As Org.BouncyCastle.Bcpg.OpenPgp.PgpCompressedData = DirectCast(pgpObject, Org.BouncyCastle.Bcpg.OpenPgp.PgpCompressedData)
                        ' Compressed data in the source is unwrapped by switching the factory to
                        ' its contents. Its old compression is dropped in favour of the new
                        ' compressor.
                        pgpFact = New Org.BouncyCastle.Bcpg.OpenPgp.PgpObjectFactory(cData.GetDataStream())
                    ElseIf TypeOf pgpObject Is Org.BouncyCastle.Bcpg.OpenPgp.PgpOnePassSignatureList Then
                        Dim onePassSignatures As Org.BouncyCastle.Bcpg.OpenPgp.PgpOnePassSignatureList = DirectCast(pgpObject, Org.BouncyCastle.Bcpg.OpenPgp.PgpOnePassSignatureList)
                        For pointer As Integer = 0 To onePassSignatures.Count - 1
                            onePassSignatures(pointer).Encode(asciiStream)
                        Next

                    ElseIf TypeOf pgpObject Is Org.BouncyCastle.Bcpg.OpenPgp.PgpLiteralData Then
                        Dim literalData As Org.BouncyCastle.Bcpg.OpenPgp.PgpLiteralData = DirectCast(pgpObject, Org.BouncyCastle.Bcpg.OpenPgp.PgpLiteralData)
                        ' The original file name and modification time are kept, and the data is
                        ' written as binary.
                        Using os As IO.Stream = pgpLiteralDataGenerator.Open(asciiStream, Org.BouncyCastle.Bcpg.OpenPgp.PgpLiteralData.Binary, literalData.FileName, literalData.ModificationTime, New Byte(65535) {})
                            Org.BouncyCastle.Utilities.IO.Streams.PipeAll(literalData.GetInputStream(), os)
                        End Using
                    ElseIf TypeOf pgpObject Is Org.BouncyCastle.Bcpg.OpenPgp.PgpSignatureList Then
                        Dim signatures As Org.BouncyCastle.Bcpg.OpenPgp.PgpSignatureList = DirectCast(pgpObject, Org.BouncyCastle.Bcpg.OpenPgp.PgpSignatureList)
                        For pointer As Integer = 0 To signatures.Count - 1
                            signatures(pointer).Encode(asciiStream)
                        Next
                    End If
                    pgpObject = pgpFact.NextPgpObject()
                End While
            End If
        Catch ex As Exception
            Throw

        Finally
            ' Generators close inner to outer (literal, compressed, then encrypted), so each
            ' layer's trailing bytes land in the layer beneath before the armor footer is written
            ' and the file is closed.
            pgpLiteralDataGenerator.Close()
            pgpCompressedDataGenerator.Close()
            pgpEncryptedDataGenerator.Close()

            If armoredOutputStream IsNot Nothing Then
                armoredOutputStream.Close()
            End If

            If outStream IsNot Nothing Then
                outStream.Flush()
                outStream.Close()
            End If
            If inStream IsNot Nothing Then
                inStream.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Checks a detached signature file against sourceFilePath using keys from publicKeyFilePath.
    ''' It returns False when the signature file has no signature list, or when no signature in it
    ''' was made by a key in the bundle. Otherwise it returns the result of Verify over the full
    ''' source bytes.
    ''' </summary>
    Public Shared Function VerifySignature(ByVal sourceFilePath As String, ByVal signatureFilePath As String, ByVal publicKeyFilePath As String) As Boolean
        Dim pgpSignatureList As Org.BouncyCastle.Bcpg.OpenPgp.PgpSignatureList = Nothing
        Using signatureInputStream As IO.Stream = Org.BouncyCastle.Bcpg.OpenPgp.PgpUtilities.GetDecoderStream(GetInputStream(System.IO.File.OpenRead(signatureFilePath)))
            Dim pgpObjectFactory As Org.BouncyCastle.Bcpg.OpenPgp.PgpObjectFactory = New Org.BouncyCastle.Bcpg.OpenPgp.PgpObjectFactory(signatureInputStream)
            Dim pgpObject As Org.BouncyCastle.Bcpg.OpenPgp.PgpObject = pgpObjectFactory.NextPgpObject()
            ' Objects before the signature list are skipped. Compressed data is unwrapped, and
            ' literal data is drained so the factory can move past it.
            While pgpObject IsNot Nothing AndAlso Not TypeOf pgpObject Is Org.BouncyCastle.Bcpg.OpenPgp.PgpSignatureList
                If TypeOf pgpObject Is Org.BouncyCastle.Bcpg.OpenPgp.PgpCompressedData Then
                    Dim pgpCompressedData As Org.BouncyCastle.Bcpg.OpenPgp.PgpCompressedData = DirectCast(pgpObject, Org.BouncyCastle.Bcpg.OpenPgp.PgpCompressedData)
                    pgpObjectFactory = New Org.BouncyCastle.Bcpg.OpenPgp.PgpObjectFactory(pgpCompressedData.GetDataStream())
                ElseIf TypeOf pgpObject Is Org.BouncyCastle.Bcpg.OpenPgp.PgpLiteralData Then
                    Org.BouncyCastle.Utilities.IO.Streams.Drain(DirectCast(pgpObject, Org.BouncyCastle.Bcpg.OpenPgp.PgpLiteralData).GetInputStream())
                End If

                pgpObject = pgpObjectFactory.NextPgpObject()
            End While
            If pgpObject Is Nothing Then
                Return False
            End If
            'Set the pgpSignatureList now
            pgpSignatureList = DirectCast(pgpObject, Org.BouncyCastle.Bcpg.OpenPgp.PgpSignatureList)
        End Using

        Dim signature As Org.BouncyCastle.Bcpg.OpenPgp.PgpSignature = Nothing

        Using publicKeyStream As IO.Stream = Org.BouncyCastle.Bcpg.OpenPgp.PgpUtilities.GetDecoderStream(System.IO.File.OpenRead(publicKeyFilePath))
            Dim pgpPubRingBundle As Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKeyRingBundle = New Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKeyRingBundle(publicKeyStream)
            Dim pgpPubKey As Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKey = Nothing

            ' Only the first signature whose key is in the bundle is checked; any others in the
            ' list are ignored.
            For pointer As Integer = 0 To pgpSignatureList.Count - 1
                Dim sig As Org.BouncyCastle.Bcpg.OpenPgp.PgpSignature = pgpSignatureList(pointer)
                pgpPubKey = pgpPubRingBundle.GetPublicKey(sig.KeyId)
                If pgpPubKey IsNot Nothing Then
                    signature = sig
                    'Signature initialized once
                    signature.InitVerify(pgpPubKey)
                    Exit For
                End If
            Next
        End Using

        If signature Is Nothing Then
            Return False
        End If

        Using fileInputStream As IO.Stream = System.IO.File.OpenRead(sourceFilePath)
            Dim b As Byte() = New Byte(65535) {}
            Dim ch As Integer
            ' AssignValue stores the byte count in ch and returns it, so the loop runs until Read
            ' returns 0 at end of file.
            While (AssignValue(Of Integer)(ch, fileInputStream.Read(b, 0, b.Length))) > 0
                signature.Update(b, 0, ch)
            End While
        End Using

        Return signature.Verify()
    End Function


    ''' <summary>
    ''' Signs inputFileName with secret key keyId from secretKeyFile, unlocked with password, using
    ''' SHA1 over the binary document. Without includeData, the target holds only a compressed
    ''' signature packet, to be checked against the file separately. With includeData, it holds a
    ''' compressed one-pass signed message: the one-pass header, then the literal data, then the
    ''' signature.
    ''' </summary>
    Public Shared Sub CreateSignatureFile(ByVal inputFileName As String, ByVal targetFileName As String, ByVal secretKeyFile As String, ByVal keyId As Long, ByVal password As String, ByVal asciiOutput As Boolean, ByVal includeData As Boolean)
        Dim secretKey As Org.BouncyCastle.Bcpg.OpenPgp.PgpSecretKey =
            GetSecretKey(secretKeyFile, keyId)

        If secretKey Is Nothing Then
            Throw New Exception("Could not find secret key")
        End If

        ' ExtractPrivateKey needs the matching passphrase, so a Nothing result is reported as a
        ' password problem.
        Dim pgpKey As Org.BouncyCastle.Bcpg.OpenPgp.PgpPrivateKey = secretKey.ExtractPrivateKey(password.ToCharArray())
        If pgpKey Is Nothing Then
            Throw New Exception("Could not access private key. Verify the password is correct")
        End If

        Dim pgpSignatureGenerator As Org.BouncyCastle.Bcpg.OpenPgp.PgpSignatureGenerator = New Org.BouncyCastle.Bcpg.OpenPgp.PgpSignatureGenerator(secretKey.PublicKey.Algorithm, Org.BouncyCastle.Bcpg.HashAlgorithmTag.Sha1)

        pgpSignatureGenerator.InitSign(Org.BouncyCastle.Bcpg.OpenPgp.PgpSignature.BinaryDocument, pgpKey)

        Dim fileInput As IO.Stream = Nothing

        Dim targetFileStream As IO.Stream = Nothing
        Dim targetArmoredStream As Org.BouncyCastle.Bcpg.ArmoredOutputStream = Nothing
        Dim pgpLiteralDataGenerator As Org.BouncyCastle.Bcpg.OpenPgp.PgpLiteralDataGenerator = New Org.BouncyCastle.Bcpg.OpenPgp.PgpLiteralDataGenerator()
        Dim pgpCompressedDataGenerator As Org.BouncyCastle.Bcpg.OpenPgp.PgpCompressedDataGenerator = New Org.BouncyCastle.Bcpg.OpenPgp.PgpCompressedDataGenerator(Org.BouncyCastle.Bcpg.CompressionAlgorithmTag.Zip)

        Dim streamToPipeTo As IO.Stream = Nothing
        Try
            fileInput = IO.File.OpenRead(inputFileName)
            If fileInput Is Nothing Then
                Throw New Exception("Invalid source file provided")
            End If

            targetFileStream = IO.File.Create(targetFileName)
            If asciiOutput Then
                targetArmoredStream = New Org.BouncyCastle.Bcpg.ArmoredOutputStream(targetFileStream)
                streamToPipeTo = targetArmoredStream
            Else
                streamToPipeTo = targetFileStream
            End If

            ' Everything below is written through the compressor, so even a bare signature ends up
            ' inside a compressed packet.
            streamToPipeTo = pgpCompressedDataGenerator.Open(streamToPipeTo)

            Dim sourceReader As Byte() = New Byte(65535) {}
            Dim totalRead As Integer

            If Not includeData Then


                While (AssignValue(Of Integer)(totalRead, fileInput.Read(sourceReader, 0, sourceReader.Length))) > 0
                    pgpSignatureGenerator.Update(sourceReader, 0, totalRead)
                End While
            Else

                Dim firstId As String
                ' Only the first user ID becomes the signer user ID subpacket. A key with no user
                ' IDs signs without hashed subpackets.
                For Each firstId In secretKey.PublicKey.GetUserIds()
                    Dim spg As Org.BouncyCastle.Bcpg.OpenPgp.PgpSignatureSubpacketGenerator = New Org.BouncyCastle.Bcpg.OpenPgp.PgpSignatureSubpacketGenerator()

                    spg.SetSignerUserId(False, firstId)
                    pgpSignatureGenerator.SetHashedSubpackets(spg.Generate())
                    Exit For
                Next

                ' The one-pass header goes before the literal data, so a reader can hash the data
                ' while it streams.
                pgpSignatureGenerator.GenerateOnePassVersion(False).Encode(streamToPipeTo)
                ' The stored file name is inputFileName exactly as passed, directory included, and
                ' the stored time is the current local time rather than the file's own time.
                Using literalDataOutputStream As IO.Stream = pgpLiteralDataGenerator.Open(streamToPipeTo, Org.BouncyCastle.Bcpg.OpenPgp.PgpLiteralData.Binary, inputFileName, DateTime.Now(), New Byte(65535) {})
                    ' Each chunk is both written into the literal packet and hashed, so a single
                    ' pass over the file serves both purposes.
                    While (AssignValue(Of Integer)(totalRead, fileInput.Read(sourceReader, 0, sourceReader.Length))) > 0
                        literalDataOutputStream.Write(sourceReader, 0, totalRead)
                        pgpSignatureGenerator.Update(sourceReader, 0, totalRead)
                    End While
                End Using
            End If

            ' Generate is called only after every byte has been passed to Update. In both modes,
            ' the signature packet comes after any data.
            pgpSignatureGenerator.Generate().Encode(streamToPipeTo)


        Catch ex As Exception
            Throw
        Finally
            ' The compressor generator is closed first to flush its last block. streamToPipeTo is
            ' the compressor's stream at this point, and the armor and file streams are closed
            ' after it.
            pgpCompressedDataGenerator.Close()
            pgpLiteralDataGenerator.Close()
            If streamToPipeTo IsNot Nothing Then
                streamToPipeTo.Flush()
                streamToPipeTo.Close()
            End If
            If targetArmoredStream IsNot Nothing Then
                targetArmoredStream.Flush()
                targetArmoredStream.Close()

            End If

            If targetFileStream IsNot Nothing Then
                targetFileStream.Flush()
                targetFileStream.Close()
            End If
            If fileInput IsNot Nothing Then
                fileInput.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Stores value into target and returns it, so a While condition can both assign and test a
    ''' read count in one expression.
    ''' </summary>
    Private Shared Function AssignValue(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function

    ''' <summary>
    ''' Returns input itself when it can seek. Otherwise it wraps input in SeekableInputStream, so
    ''' the decoding code receives a stream that can seek.
    ''' </summary>
    Private Shared Function GetInputStream(ByVal input As System.IO.Stream) As System.IO.Stream
        Dim result As System.IO.Stream = input
        If input.CanSeek = False Then
            result = New SeekableInputStream(input)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Encrypts fileName for encKeys into a stream supplied by the caller. The compressed literal
    ''' data is built completely in a MemoryStream first, so the whole file is held in memory, and
    ''' its length is then known. When armor is set, the armor wrapper is closed here to write its
    ''' footer.
    ''' </summary>
    Public Shared Sub EncryptFile(ByVal outputStream As IO.Stream, ByVal fileName As String, ByVal encKeys As List(Of Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKey), ByVal armor As Boolean, ByVal withIntegrityCheck As Boolean)

        If armor Then
            outputStream = New Org.BouncyCastle.Bcpg.ArmoredOutputStream(outputStream)
        End If

        Try
            Dim bOut As New IO.MemoryStream()
            Dim comData As New Org.BouncyCastle.Bcpg.OpenPgp.PgpCompressedDataGenerator(Org.BouncyCastle.Bcpg.CompressionAlgorithmTag.Zip)
            Org.BouncyCastle.Bcpg.OpenPgp.PgpUtilities.WriteFileToLiteralData(comData.Open(bOut), Org.BouncyCastle.Bcpg.OpenPgp.PgpLiteralData.Binary, New IO.FileInfo(fileName))
            comData.Close()

            Dim pk As New Org.BouncyCastle.Bcpg.OpenPgp.PgpEncryptedDataGenerator(Org.BouncyCastle.Bcpg.SymmetricKeyAlgorithmTag.Cast5, withIntegrityCheck, New Org.BouncyCastle.Security.SecureRandom())
            For Each encKey As Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKey In encKeys
                pk.AddMethod(encKey)
            Next


            Dim bytes As Byte() = bOut.ToArray()
            ' Given a length instead of a buffer, Open writes a single packet of that known size,
            ' which is bytes.Length here.
            Dim cOut As IO.Stream = pk.Open(outputStream, bytes.Length)
            cOut.Write(bytes, 0, bytes.Length)
            ' Closing the encrypted stream adds the integrity packet when withIntegrityCheck is
            ' set.
            cOut.Close()

            If armor Then
                outputStream.Close()
            End If
        Catch ex As Org.BouncyCastle.Bcpg.OpenPgp.PgpException
            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Maps the key ID of each encryption-capable public key to the first user ID of its ring's
    ''' master key. The file is closed as soon as the bundle is parsed, even when parsing throws.
    ''' </summary>
    Public Shared Function GetPublicKeysListFromFile(ByVal fileName As String) As Dictionary(Of Long, String)
        Dim fInputStream As System.IO.Stream = System.IO.File.OpenRead(fileName)
        Dim ret As New Dictionary(Of Long, String)
        Dim pgpFile As Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKeyRingBundle = Nothing
        Try
            pgpFile = New Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKeyRingBundle(Org.BouncyCastle.Bcpg.OpenPgp.PgpUtilities.GetDecoderStream(fInputStream))
        Finally
            fInputStream.Close()
        End Try

        For Each pPass As Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKeyRing In pgpFile.GetKeyRings()
            Dim pASS As Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKey
            Try
                ' A ring whose GetPublicKey call throws is skipped entirely.
                pASS = pPass.GetPublicKey()
            Catch ex As Exception
                Continue For
            End Try

            ' userId is reset for each ring and filled in when the master key is reached. A key
            ' listed before the master key, or any key in a ring whose master key has no user IDs,
            ' maps to the empty string.
            Dim userId As String = System.String.Empty
            For Each pPass1 As Org.BouncyCastle.Bcpg.OpenPgp.PgpPublicKey In pPass.GetPublicKeys()
                If pPass1.IsMasterKey = True Then

                    For Each uID As String In pPass1.GetUserIds()
                        userId = uID
                        Exit For
                    Next
                End If
                ' Master keys and subkeys alike are added when they can encrypt. Dictionary.Add
                ' throws ArgumentException if a key ID repeats across rings.
                If pPass1.IsEncryptionKey = True Then
                    ret.Add(pPass1.KeyId, userId)
                End If
            Next
        Next

        Return ret
    End Function

    ''' <summary>
    ''' Maps the key ID of each signing-capable secret key to its own first user ID. Keys with no
    ''' user IDs are left out, because the inner loop never runs for them.
    ''' </summary>
    Public Shared Function GetSecretKeysListFromFile(ByVal fileName As String) As Dictionary(Of Long, String)
        Dim fInputStream As System.IO.Stream = System.IO.File.OpenRead(fileName)
        Dim ret As New Dictionary(Of Long, String)
        Dim pgpSec As Org.BouncyCastle.Bcpg.OpenPgp.PgpSecretKeyRingBundle = Nothing
        Try
            pgpSec = New Org.BouncyCastle.Bcpg.OpenPgp.PgpSecretKeyRingBundle(Org.BouncyCastle.Bcpg.OpenPgp.PgpUtilities.GetDecoderStream(fInputStream))
        Finally
            fInputStream.Close()
        End Try

        For Each pPass As Org.BouncyCastle.Bcpg.OpenPgp.PgpSecretKeyRing In pgpSec.GetKeyRings()
            For Each pPass1 As Org.BouncyCastle.Bcpg.OpenPgp.PgpSecretKey In pPass.GetSecretKeys()
                If pPass1.IsSigningKey = True Then
                    For Each uID As Object In pPass1.UserIds
                        ' Add throws ArgumentException on a repeated key ID, and Exit For keeps
                        ' only the first user ID.
                        ret.Add(pPass1.KeyId, CStr(uID))
                        Exit For
                    Next
                End If
            Next
        Next
        Return ret
    End Function

End Class
End Namespace
