Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports Microsoft.SqlServer.Dts.Runtime

Namespace PGPTask

    ''' <summary>
    ''' Encrypts or decrypts a file, creates a signature file, or verifies a signature, with the
    ''' key rings named by file connection managers or variables (PGPMethods does the work).
    ''' SelectedKeys holds key IDs separated by ";".
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never),
     DtsTask(DisplayName:="TF PGP Task",
             Description:="Encrypts, decrypts, signs and verifies files with PGP keys",
             TaskType:=Constants.TASK_TYPE,
             UITypeName:=Constants.UI_TYPE_NAME,
             IconResource:=Constants.ICON_FILE),
     System.Runtime.InteropServices.Guid("29C400C8-995D-4A5E-BE49-872EC9749216")>
    Public Class PGPTask
        Inherits Task
        Implements IDTSComponentPersist

        ''' <summary>
        ''' The default action is Encrypt_File, so a new task is validated against the public key
        ''' ring and SelectedKeys until another action is chosen.
        ''' </summary>
        <TaskProperty()> Public Property TaskAction As Enums.PGPTaskActionEnum = Enums.PGPTaskActionEnum.Encrypt_File
        <TaskProperty()> Public Property SourceFile As String = String.Empty
        ''' <summary>
        ''' This flag is used only when encrypting, where it is passed unchanged as the last
        ''' argument to PGPMethods.EncryptFile1.
        ''' </summary>
        <TaskProperty()> Public Property SourceFileIsVariable As Boolean
        <TaskProperty()> Public Property SourceFileIsSigned As Boolean
        <TaskProperty()> Public Property DestinationFile As String = String.Empty
        <TaskProperty()> Public Property DestinationFileIsVariable As Boolean
        <TaskProperty()> Public Property PublicKeyRing As String = String.Empty
        <TaskProperty()> Public Property PublicKeyRingIsVariable As Boolean
        ''' <summary>
        ''' This holds decimal key IDs separated by semicolons, read by GetKeyIds. For example, "
        ''' 123; 456;;" yields 123 and 456.
        ''' </summary>
        <TaskProperty()> Public Property SelectedKeys As String = String.Empty
        <TaskProperty()> Public Property PrivateKeyRing As String = String.Empty
        <TaskProperty()> Public Property PrivateKeyRingIsVariable As Boolean
        <TaskProperty()> Public Property OverwriteExistingFile As Boolean
        <TaskProperty()> Public Property OutputAsAscii As Boolean
        ''' <summary>
        ''' PasswordPropertyText masks the value in property grids. The password is passed only to
        ''' decryption and signature creation.
        ''' </summary>
        <PasswordPropertyText(True)>
        <TaskProperty()> Public Property Password As String = String.Empty
        <TaskProperty()> Public Property IncludeFileData As Boolean
        ''' <summary>
        ''' This is used only by Verify_File_Signature. When it is empty, the Boolean result is only
        ''' reported as an information event.
        ''' </summary>
        <TaskProperty()> Public Property ResultsVariable As String = String.Empty
        <TaskProperty()> Public Property UseOldFormat As Boolean
        ''' <summary>
        ''' This is honoured only by Encrypt_File, and only after EncryptFile1 returns, so a failed
        ''' encryption keeps the source.
        ''' </summary>
        <TaskProperty()> Public Property RemoveSource As Boolean
        <TaskProperty()> Public Property VerifySignature As Boolean

        ''' <summary>
        ''' Validate checks only that the needed names are filled in; file existence is checked
        ''' later by Execute. It stops at the first problem, so each run reports at most one error.
        ''' </summary>
        Public Overrides Function Validate(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents, log As IDTSLogging) As DTSExecResult
            ' This check runs before any property check, on every validation.
            Licensing.CheckLicense("IsPGPTaskEnabled")

            If String.IsNullOrEmpty(SourceFile) Then
                componentEvents.FireError(0, "Validate", "Please select the source file.", String.Empty, 0)
                Return DTSExecResult.Failure
            End If
            If String.IsNullOrEmpty(DestinationFile) Then
                componentEvents.FireError(0, "Validate", "Please select the destination file.", String.Empty, 0)
                Return DTSExecResult.Failure
            End If
            ' Each action needs different rings. Encrypt needs public keys, decrypt and sign need
            ' the private ring, and verify needs only the public ring.
            Select Case TaskAction
                Case Enums.PGPTaskActionEnum.Encrypt_File
                    ' A value such as ";" passes this check but gives GetKeyIds an empty list,
                    ' which fails only at run time.
                    If String.IsNullOrEmpty(PublicKeyRing) OrElse String.IsNullOrEmpty(SelectedKeys) Then
                        componentEvents.FireError(0, "Validate", "Please select the public key ring and the keys to encrypt with.", String.Empty, 0)
                        Return DTSExecResult.Failure
                    End If
                Case Enums.PGPTaskActionEnum.Decrypt_File
                    If String.IsNullOrEmpty(PrivateKeyRing) Then
                        componentEvents.FireError(0, "Validate", "Please select the private key ring.", String.Empty, 0)
                        Return DTSExecResult.Failure
                    End If
                    ' The public ring is required for decryption only when the signature is also
                    ' to be verified.
                    If VerifySignature AndAlso String.IsNullOrEmpty(PublicKeyRing) Then
                        componentEvents.FireError(0, "Validate", "Please select the public key ring to verify the signature with.", String.Empty, 0)
                        Return DTSExecResult.Failure
                    End If
                Case Enums.PGPTaskActionEnum.Create_Signature_File
                    If String.IsNullOrEmpty(PrivateKeyRing) OrElse String.IsNullOrEmpty(SelectedKeys) Then
                        componentEvents.FireError(0, "Validate", "Please select the private key ring and the signing key.", String.Empty, 0)
                        Return DTSExecResult.Failure
                    End If
                Case Enums.PGPTaskActionEnum.Verify_File_Signature
                    If String.IsNullOrEmpty(PublicKeyRing) Then
                        componentEvents.FireError(0, "Validate", "Please select the public key ring.", String.Empty, 0)
                        Return DTSExecResult.Failure
                    End If
                ' This catches enum values outside the four known actions, for example a bad
                ' number loaded from XML.
                Case Else
                    componentEvents.FireError(0, "Validate", "Please select what the task action.", String.Empty, 0)
                    Return DTSExecResult.Failure
            End Select
            Return DTSExecResult.Success
        End Function

        ''' <summary>
        ''' The path held by the variable or the file connection manager of that name.
        ''' </summary>
        Private Shared Function ResolvePath(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents, name As String, isVariable As Boolean) As String
            ' An unused ring name resolves to an empty path instead of touching variables or
            ' connections. An empty source path then fails the File.Exists check in Execute.
            If String.IsNullOrEmpty(name) Then
                Return String.Empty
            End If
            If isVariable Then
                ' When the flag is set, the name is a package variable whose value is converted to
                ' text and used as the path.
                Return SharedMethods.GetVariable(variableDispenser, name).ToString()
            End If
            Return SharedMethods.GetFileConnectionManager(connections, componentEvents, name)
        End Function

        ''' <summary>
        ''' Key IDs are parsed fresh on each call, so edits to SelectedKeys take effect at the next
        ''' Execute.
        ''' </summary>
        Private Function GetKeyIds() As List(Of Long)
            Dim ids As New List(Of Long)
            For Each id As String In SelectedKeys.Split(New Char() {";"c}, StringSplitOptions.RemoveEmptyEntries)
                ' Long.Parse reads decimal digits only, so a hexadecimal ID throws
                ' FormatException. Execute catches it and reports it as an error.
                ids.Add(Long.Parse(id.Trim(), Globalization.CultureInfo.InvariantCulture))
            Next
            Return ids
        End Function

        ''' <summary>
        ''' Every exception in the body is turned into one FireError and a Failure result, so
        ''' nothing propagates to the package.
        ''' </summary>
        Public Overrides Function Execute(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents, log As IDTSLogging, transaction As Object) As DTSExecResult
            Try
                ' All four paths are resolved before the action is chosen, so a bad variable or
                ' connection name for an unused ring still fails the run.
                Dim source As String = ResolvePath(connections, variableDispenser, componentEvents, SourceFile, SourceFileIsVariable)
                Dim destination As String = ResolvePath(connections, variableDispenser, componentEvents, DestinationFile, DestinationFileIsVariable)
                Dim publicRing As String = ResolvePath(connections, variableDispenser, componentEvents, PublicKeyRing, PublicKeyRingIsVariable)
                Dim privateRing As String = ResolvePath(connections, variableDispenser, componentEvents, PrivateKeyRing, PrivateKeyRingIsVariable)

                ' The source must exist for every action, including verification, before any
                ' destination file is touched.
                If Not File.Exists(source) Then
                    Throw New FileNotFoundException("The source file was not found.", source)
                End If

                Select Case TaskAction
                    Case Enums.PGPTaskActionEnum.Encrypt_File
                        ' This runs before the keys are read, so an existing destination is
                        ' deleted even if key lookup or encryption then fails.
                        CheckOverwrite(destination)
                        Dim keys = PGPMethods.ReadPublicKey(publicRing, GetKeyIds())
                        PGPMethods.EncryptFile1(destination, source, keys, OutputAsAscii, UseOldFormat, SourceFileIsSigned)
                        If RemoveSource Then
                            File.Delete(source)
                        End If
                    Case Enums.PGPTaskActionEnum.Decrypt_File
                        CheckOverwrite(destination)
                        ' The public ring path is always passed, empty or not; VerifySignature
                        ' decides whether it is needed.
                        PGPMethods.DecryptFile1(source, privateRing, destination, Password, VerifySignature, publicRing)
                    Case Enums.PGPTaskActionEnum.Create_Signature_File
                        CheckOverwrite(destination)
                        ' Only the first parsed key ID signs. An empty list throws here and ends
                        ' up as a reported error.
                        PGPMethods.CreateSignatureFile(source, destination, privateRing, GetKeyIds()(0), Password, OutputAsAscii, IncludeFileData)
                    Case Enums.PGPTaskActionEnum.Verify_File_Signature
                        ' DestinationFile is passed as the second input here and is not
                        ' overwritten, so CheckOverwrite is skipped for this action.
                        Dim valid As Boolean = PGPMethods.VerifySignature(source, destination, publicRing)
                        ' The Boolean is written to the variable as is. A verification that
                        ' returns False still ends in Success.
                        If Not String.IsNullOrEmpty(ResultsVariable) Then
                            SharedMethods.SetVariable(variableDispenser, ResultsVariable, valid)
                        End If
                        componentEvents.FireInformation(0, "PGP Task", String.Format("Signature of '{0}' is {1}.", source, If(valid, "valid", "not valid")), String.Empty, 0, False)
                End Select
                Return DTSExecResult.Success
            Catch ex As Exception
                componentEvents.FireError(0, "Execute", ex.Message, String.Empty, 0)
                Return DTSExecResult.Failure
            End Try
        End Function

        ''' <summary>
        ''' If OverwriteExistingFile is set, an existing file is deleted up front rather than
        ''' replaced by the writer. Without the flag, an IOException stops the action before any
        ''' work is done.
        ''' </summary>
        Private Sub CheckOverwrite(destination As String)
            If File.Exists(destination) Then
                If Not OverwriteExistingFile Then
                    Throw New IOException(String.Format("The destination file '{0}' already exists and Overwrite Existing File is not set.", destination))
                End If
                File.Delete(destination)
            End If
        End Sub

        ''' <summary>
        ''' Loading and saving are both handed to PropertyPersister with this instance, so the two
        ''' must stay matched for the task's settings to survive a save and reload.
        ''' </summary>
        Public Sub LoadFromXML(node As XmlElement, infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.LoadFromXML
            PropertyPersister.LoadFromXML(Me, node, infoEvents)
        End Sub

        ''' <summary>
        ''' Unlike LoadFromXML, no info events are passed here, so saving cannot report warnings
        ''' through them.
        ''' </summary>
        Public Sub SaveToXML(doc As XmlDocument, infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.SaveToXML
            PropertyPersister.SaveToXML(Me, doc)
        End Sub
    End Class

End Namespace
