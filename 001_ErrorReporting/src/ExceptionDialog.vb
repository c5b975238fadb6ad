' Shows an error in a modal dialog and lets the user send a report of it to an error-report web
' service. The constructor records a stack trace and message text for the given exception or
' object, and the ExceptionArgs overload adds application details before the dialog is shown.
' Clicking the details link, or the send step, fills errMsg with machine, process and assembly
' data through PopulateAdditionalInfo. The send button steps through a small wizard tracked by
' CurStep: first a feedback and e-mail panel, then an asynchronous submit whose completion handler
' may open a returned web address. Closing with OK keeps the e-mail address in user settings.
Imports System.Text
Imports System.Reflection
Imports System.Globalization

Public Class ExceptionDialog

#Region "Functions"

    Private Structure OSInfo
        Dim OSName As String  'Microsoft Windows XP Professional
        Dim OSVersionNumber As String  '5.1.2600 (VM version)
        Dim OSBitness As String ' "32Bit"
    End Structure

    ''' <summary>
    ''' Application details that PopulateAdditionalInfo copies into the report; only the
    ''' ExceptionArgs overload of ShowException sets them, so the other overloads leave them at
    ''' Nothing or False.
    ''' </summary>
    Private _appEdition As String
    Private _appSerialNumber As String
    Private _appIsTrial As Boolean
    Private _appProductName As String
    Private _appVersion As String
    Private _appRegisteredTo As String
    ''' <summary>
    ''' Shows the dialog modally and disposes it when it closes; prompt may be an Exception, any
    ''' other object, or Nothing.
    ''' </summary>
    Public Shared Sub ShowException(ByVal prompt As Object, ByVal title As String) 
        Using dialog As New ExceptionDialog(prompt, title)
            dialog.ShowDialog()
        End Using
    End Sub

    Public Shared Sub ShowException(ByVal prompt As Object)
        Using dialog As New ExceptionDialog(prompt, "Error")
            dialog.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Unlike the other overloads, this one fills the application fields and decides whether the
    ''' send button shows; the Finally block disposes the form even if ShowDialog throws.
    ''' </summary>
    Public Shared Sub ShowException(ByVal exceptionArgs As ExceptionArgs) 
        Dim exceptionDialog As New ExceptionDialog(exceptionArgs.Prompt, exceptionArgs.Title)
        exceptionDialog._appProductName = exceptionArgs.AppName
        exceptionDialog._appVersion = exceptionArgs.AppVersion
        exceptionDialog._appIsTrial = exceptionArgs.AppIsTrial
        exceptionDialog._appSerialNumber = exceptionArgs.SerialNumber
        exceptionDialog._appRegisteredTo = exceptionArgs.AppRegisteredTo
        exceptionDialog._appEdition = exceptionArgs.AppEdition
        Try
            exceptionDialog.cmdSendError.Visible = exceptionArgs.IsSubmitErrorButtonVisible
            exceptionDialog.ShowDialog()
        Finally
            If exceptionDialog IsNot Nothing Then exceptionDialog.Dispose()
        End Try

    End Sub

    Private _title As String = "Error Message"
    Private _exception As Object
    ''' <summary>
    ''' Declared WithEvents so errorsrv_SubmitErrorCompleted receives the result of the asynchronous
    ''' submit; the send step creates a new instance each time.
    ''' </summary>
    Private WithEvents errorsrv As ErrorReportService.ErrorReport
    ''' <summary>
    ''' One report per dialog, filled in stages: the stack trace in the constructor, the time in
    ''' ExceptionMessageOrObject, and the rest in PopulateAdditionalInfo and the send step.
    ''' </summary>
    Private errMsg As New ErrorReportService.ErrorMessage

    Public Sub New(ByVal exception As Object, ByVal title As String)
        Me.InitializeComponent()

        ' A real exception gets a trace that walks its inner exceptions; any other prompt records
        ' the current call stack, that is, where the dialog is being built.
        Dim ex As Exception = TryCast(exception, Exception)
        If ex IsNot Nothing Then
            errMsg.ErrorStackTrace = GetExceptionStackTrace(ex)
        Else
            errMsg.ErrorStackTrace = My.Application.Info.StackTrace
        End If

        Me.Title = title
        Me.ExceptionMessageOrObject = exception
        ' Stays hidden until the details link is clicked.
        txtAdditionalInfo.Visible = False

    End Sub

    ''' <summary>
    ''' Writes the outer exception, then each inner exception in turn after a numbered separator;
    ''' for example, an exception wrapping one inner exception yields the outer block, a "Start Of
    ''' Inner Exception 1" line, then the inner block.
    ''' </summary>
    Private Shared Function GetExceptionStackTrace(ByVal actualException As Exception) As String
        Dim traceBuilder As New StringBuilder()
        Dim exceptionCount As Integer = 0
        AddExceptionDetail(traceBuilder, actualException)

        While Not (actualException.InnerException Is Nothing)
            actualException = actualException.InnerException
            exceptionCount += 1
            traceBuilder.Append("-------------------- Start Of Inner Exception ")
            traceBuilder.Append(exceptionCount.ToString(CultureInfo.InvariantCulture))
            traceBuilder.AppendLine(" --------------------")
            AddExceptionDetail(traceBuilder, actualException)
        End While

        Return traceBuilder.ToString()
    End Function

    ''' <summary>
    ''' Handles adding information about a specific Exception to the stack trace
    ''' </summary>
    Private Shared Sub AddExceptionDetail(ByVal traceBuilder As StringBuilder, ByVal actualException As Exception)
        traceBuilder.Append("Exception Type: ")
        traceBuilder.AppendLine(actualException.GetType().Name)

        traceBuilder.Append("Message: ")
        traceBuilder.AppendLine(actualException.Message)

        traceBuilder.AppendLine("Stack Trace: ")
        ' StackTrace is Nothing for an exception that was never thrown, and AppendLine then writes
        ' only the line break.
        traceBuilder.AppendLine(actualException.StackTrace)
    End Sub

    Public Property Title() As String
        Get
            Return _title
        End Get
        Set(ByVal value As String)
            ' Equal values return early, so the form caption is written only on a change.
            If _title = value Then
                Exit Property
            End If
            _title = value
            MyBase.Text = value
        End Set
    End Property

    Public Property ExceptionMessageOrObject() As Object
        Get
            Return _exception
        End Get
        Set(ByVal value As Object)
            _exception = value
            ' The message box shows the flattened message chain built by GetException.
            txtMessage.Text = GetException(value)
            ' The logged time is when the object is assigned, not when the report is sent.
            errMsg.TimeLogged = DateTime.Now
        End Set
    End Property

    ''' <summary>
    ''' Copies application, OS, memory and assembly details into errMsg and writes a readable
    ''' summary into txtAdditionalInfo. Each run overwrites the same fields. The send step calls it
    ''' only while the details link is still visible, which stays true until the link click has run.
    ''' </summary>
    Public Sub PopulateAdditionalInfo()

        If Not TypeOf _exception Is Exception Then
            txtAdditionalInfo.Text = "No additional information found"
        End If

        Dim sb As New StringBuilder
        errMsg.Product = _appProductName
        errMsg.ApplicationVersion = _appVersion
        errMsg.CurrentDirectory = My.Application.Info.DirectoryPath
        errMsg.DiagnosticInfo = ""
        errMsg.Edition = _appEdition
        errMsg.SerialNumber = _appSerialNumber
        errMsg.RegisteredTo = _appRegisteredTo
        errMsg.IsTrial = _appIsTrial
        errMsg.CurrentDirectory = My.Application.Info.DirectoryPath
        errMsg.OSVersion = GetOperatingSystem() 'this version contains OS / Bit etc.
        errMsg.OSVersionNumber = My.Computer.Info.OSVersion.ToString()
        errMsg.OSBitness = SystemHelper.GetOSBitness.ToString()

        errMsg.LicenseInfo = ""
        errMsg.WorkingSet = My.Application.Info.WorkingSet
        ' If the dialog was given Nothing, the error type is left empty.
        errMsg.ErrorType = If(Me.ExceptionMessageOrObject Is Nothing, String.Empty, Me.ExceptionMessageOrObject.GetType.FullName)
        errMsg.ErrorMessage1 = Me.txtMessage.Text
        errMsg.ErrorReport = ""
        errMsg.TotalPhysicalMem = My.Computer.Info.TotalPhysicalMemory
        errMsg.TotalFreePhysicalMem = My.Computer.Info.AvailablePhysicalMemory
        errMsg.LoadedAssemblies = GetLoadedAssemblies()
        sb.AppendLine("Product: " & errMsg.Product)
        sb.AppendLine("Version: " & errMsg.ApplicationVersion)
        ' Bytes are divided by 1024 twice to give MB, rounded to one place; for example,
        ' 8589934592 bytes shows as 8192.
        sb.AppendLine("Total Physical Memory: " & Math.Round(My.Computer.Info.TotalPhysicalMemory / 1024 / 1024, 1) & " (MB)")
        sb.AppendLine("Available Physical Memory: " & Math.Round(My.Computer.Info.AvailablePhysicalMemory / 1024 / 1024, 1) & " (MB)")
        sb.AppendLine("Trial: " & errMsg.IsTrial)
        sb.AppendLine("Registered To: " & errMsg.RegisteredTo)
        sb.AppendLine("S/N: " & errMsg.SerialNumber)
        sb.AppendLine("Edition: " & errMsg.Edition)
        ' The working set is rounded to two places instead.
        sb.AppendLine("Working Set: " & Math.Round(My.Application.Info.WorkingSet / 1024 / 1024, 2) & " (MB)")
        sb.AppendLine("Operating System: " & errMsg.OSVersion)
        sb.AppendLine("Directory Path: " & errMsg.CurrentDirectory)
        sb.AppendLine("Error Message: " & errMsg.ErrorMessage1)
        ' This is the trace captured in the constructor.
        sb.AppendLine("Call Stack: " & errMsg.ErrorStackTrace)
        sb.AppendLine("Loaded Assemblies: " & Environment.NewLine & errMsg.LoadedAssemblies)
        Me.txtAdditionalInfo.Text = sb.ToString

    End Sub

#End Region

#Region "Form Events"

    ''' <summary>
    ''' Fills the details, grows the form to a height of 450, puts the message panel in a single row
    ''' so the details box fits below it, and hides the link so this runs only once. Any exception
    ''' is swallowed, so the dialog stays open.
    ''' </summary>
    Private Sub linkShowAdditionalInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles linkShowAdditionalInfo.Click
        Try
            ''add more information about the error
            PopulateAdditionalInfo()
            Me.Size = New Size(Me.Width, 450)
            TableLayoutPanel1.SetRowSpan(pnlMessage, 1)
            txtAdditionalInfo.Visible = True
            txtAdditionalInfo.WordWrap = False
            txtAdditionalInfo.ScrollBars = ScrollBars.Both
            linkShowAdditionalInfo.Visible = False
            txtAdditionalInfo.DeselectAll()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Obtains the exception message from the given object.
    ''' </summary>
    Private Shared Function GetException(ByVal prompt As Object) As String
        ' Joins each inner message on its own line, indented three spaces per nesting level; for
        ' example, "A" wrapping "B" wrapping "C" gives "A", "   B", "      C". Nothing gives an
        ' empty string, and any other object gives its ToString.
        Dim ex As Exception = TryCast(prompt, Exception)
        If ex IsNot Nothing Then
            Dim message As String = ex.Message
            Dim level As Integer = 0
            Do While ex.InnerException IsNot Nothing
                level += 1
                ex = ex.InnerException
                If ex Is Nothing Then
                    Exit Do
                End If
                message += Environment.NewLine & Space(level * 3) & ex.Message
            Loop
            Return message
        ElseIf prompt Is Nothing Then
            Return String.Empty
        Else
            Return prompt.ToString
        End If
    End Function

    ''' <summary>
    ''' Queries WMI Win32_OperatingSystem on the local machine and appends one text per item
    ''' returned: caption, architecture and service pack, then version, language and organization.
    ''' If the query itself fails, the .NET OSVersion string is returned instead.
    ''' </summary>
    Private Shared Function GetOperatingSystem() As String
        Dim osString As String = ""
        Try
            Dim strCurrentServicePackVersion As String = String.Empty
            Dim strComputer As String = "."
            ' These late-bound COM calls need Option Strict Off in this file.
            Dim objWMIService = _
            GetObject("winmgmts:{impersonationLevel=impersonate}!\\" & strComputer & "\root\cimv2").ExecQuery("SELECT * FROM Win32_OperatingSystem")
            Dim objitem As Object
            Dim strOSArchitecture As String

            For Each objitem In objWMIService
                With objitem
                    Try
                        ' A major version of 0 means no service pack, so nothing is added;
                        ' otherwise, for example, 3 and 0 give " Service Pack 3.0". An error while
                        ' reading these properties leaves the previous value in place.
                        If objitem.ServicePackMajorVersion <= 0 Then
                            strCurrentServicePackVersion = ""
                        Else
                            strCurrentServicePackVersion = " Service Pack " & objitem.ServicePackMajorVersion & "." & objitem.ServicePackMinorVersion
                        End If
                    Catch ex As Exception
                    End Try
                    Try
                        ' When reading OSArchitecture throws, the text falls back to
                        ' SystemHelper's bitness, with a leading space.
                        strOSArchitecture = objitem.OSArchitecture

                    Catch ex As Exception
                        If SystemHelper.GetOSBitness = SystemHelper.enumBitness.Bit64 Then
                            strOSArchitecture = " 64Bit"
                        Else
                            strOSArchitecture = " 32Bit"
                        End If
                    End Try
                    osString &= String.Format(CultureInfo.CurrentCulture, "{0}{2}{1} (Version: {3}, Language: {4}, Organization:{5}) ", _
                                             .Caption, strCurrentServicePackVersion, strOSArchitecture, .Version, .OSLanguage, _
                                               .Organization)
                End With
            Next
            Return osString
        Catch ex As Exception
            Return Environment.OSVersion.ToString()
        End Try
    End Function
    ''' <summary>
    ''' Lists each loaded assembly as a numbered entry with its full name and file location.
    ''' Location throws NotSupportedException for dynamic assemblies, so those entries show an empty
    ''' location.
    ''' </summary>
    Private Shared Function GetLoadedAssemblies() As String
        Dim sb As New StringBuilder
        Dim i As Integer
        Dim location As String = ""
        For Each a As System.Reflection.Assembly In My.Application.Info.LoadedAssemblies
            i += 1
            Try
                location = a.Location
            Catch exc As NotSupportedException
                location = ""
            End Try
            ' The inner String.Format first builds a format string in which {{0}} and {{1}} become
            ' {0} and {1}. For i = 2 it yields "  [2]", a tab, "{0}", a tab, " {1}" and a newline,
            ' and AppendFormat then fills these with the name and location.
            sb.AppendFormat(String.Format(CultureInfo.CurrentCulture, "  [{0}]{1}{{0}}{1} {{1}}{2}", i, vbTab, Environment.NewLine), a.FullName, location)
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Wizard step for the send button. It starts at 1, so the first click shows the feedback panel
    ''' (step 2) and the second click submits (step 3); later clicks match no case.
    ''' </summary>
    Dim CurStep As Integer = 1
    Private Sub cmdSendError_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSendError.Click
        Try
            CurStep = CurStep + 1
            Select Case CurStep
                Case 2
                    pnlMessage.Visible = False
                    pnlFeedback.Visible = True
                    Panel3.Visible = False

                    ' Prefills the address that cmdOK_Click last saved.
                    txtEmail.Text = My.Settings.LastEmail
                    cmdSendError.Text = "Next"

                Case 3

                    Try
                        ' Disabled before submitting so a second click cannot start another
                        ' submit.
                        cmdSendError.Enabled = False
                        pnlMessage.Visible = False
                        pnlFeedback.Visible = False
                        Panel3.Visible = True
                        errMsg.FeedBack = txtFeedback.Text
                        errMsg.Email = txtEmail.Text
                        ' Lets the progress panel paint before the synchronous work that follows,
                        ' which includes the WMI query.
                        System.Windows.Forms.Application.DoEvents()
                        If linkShowAdditionalInfo.Visible = True Then
                            PopulateAdditionalInfo()
                        End If
                        ' A new service proxy is created for each submission; the result arrives
                        ' in errorsrv_SubmitErrorCompleted.
                        errorsrv = New ErrorReportService.ErrorReport
                        errorsrv.SubmitErrorAsync(errMsg)
                    Catch ex As Exception
                        ' Only failures raised before the async call returns land here; they
                        ' replace the progress indicators with the resolution link shown in red.
                        lblProcessMsg.Visible = False
                        picProgress.Visible = False
                        LinkResolution1.ForeColor = System.Drawing.Color.Red
                        LinkResolution1.LinkColor = System.Drawing.Color.Red
                        LinkResolution1.ActiveLinkColor = System.Drawing.Color.Red
                        LinkResolution1.Visible = True
                    End Try

            End Select
        Catch ex As Exception
            ''remove the error reporting server from type for being unsubscribed of error exceptions
            ''this would allow developer or technician to respond to errors while live.
            ''else will result critical error if error reporting is down
        End Try
    End Sub
    ''' <summary>
    ''' Hides the progress display and shows the link. The link text changes and a browser opens
    ''' only when the result is an absolute http or https address that does not contain NORETURN in
    ''' any letter case.
    ''' </summary>
    Private Sub errorsrv_SubmitErrorCompleted(ByVal sender As Object, ByVal e As ErrorReportService.SubmitErrorCompletedEventArgs) Handles errorsrv.SubmitErrorCompleted
        Try
            lblProcessMsg.Visible = False
            picProgress.Visible = False
            LinkResolution1.Visible = True
            If Not String.IsNullOrEmpty(e.Result) Then
                Dim solutionUri As Uri = Nothing
                If Not e.Result.ToUpper(CultureInfo.InvariantCulture).Contains("NORETURN") AndAlso TryGetWebUri(e.Result, solutionUri) Then
                    LinkResolution1.Text = "Found solution. Click on the following URL to see more information." & _
                     Environment.NewLine & Environment.NewLine & e.Result
                    ' The Tag holds the address so linkResolution_Click can reopen it; with no
                    ' Tag, that handler opens a default support search page.
                    LinkResolution1.Tag = solutionUri.AbsoluteUri
                    System.Diagnostics.Process.Start(solutionUri.AbsoluteUri)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Accepts only absolute http or https addresses, so file paths and other schemes never reach
    ''' Process.Start.
    ''' </summary>
    Private Shared Function TryGetWebUri(ByVal value As String, ByRef result As Uri) As Boolean
        Return Uri.TryCreate(value, UriKind.Absolute, result) AndAlso _
            (result.Scheme = Uri.UriSchemeHttp OrElse result.Scheme = Uri.UriSchemeHttps)
    End Function

    Private Sub linkResolution_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkResolution1.Click
        Try
            If LinkResolution1.Tag Is Nothing Then
                System.Diagnostics.Process.Start("http://support.example/forum/yaf_search.aspx")
            Else
                Process.Start(LinkResolution1.Tag)
            End If
            ' Reuses the OK handler to save the e-mail setting; that handler ignores its sender
            ' and arguments.
            cmdOK_Click(Nothing, Nothing)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            ' An empty box keeps the previously stored address, but settings are saved either way.
            If Not String.IsNullOrEmpty(txtEmail.Text) Then
                My.Settings.LastEmail = txtEmail.Text
            End If
            My.Settings.Save()
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
