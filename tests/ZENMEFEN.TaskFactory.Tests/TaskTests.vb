Imports System.Reflection
Imports ZENMEFEN.TaskFactory.Enums

''' <summary>The Compression, Timer and File Properties tasks do their work in a package.</summary>
Public Class TaskTests
    Implements IDisposable

    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "tf-tasks-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(_folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(_folder, True)
    End Sub

    <Fact>
    Public Sub Compression_ZipsAFileAndUnzipsIt()
        Dim source = Path.Combine(_folder, "data.txt")
        File.WriteAllText(source, "hello zip")
        Dim archive = Path.Combine(_folder, "data.zip")
        Dim extracted = Path.Combine(_folder, "out")
        Dim package As New Package()
        package.Variables.Add("Source", False, "User", source)
        package.Variables.Add("Archive", False, "User", archive)
        package.Variables.Add("Extracted", False, "User", extracted)
        Dim events As New RecordingEvents()

        Dim zip = NewCompressionTask(CompressionTaskActionEnum.Compress, "User::Source", "User::Archive", package, events)
        Assert.Equal(DTSExecResult.Success, zip.Execute(package.Connections, package.VariableDispenser, events, Nothing, Nothing))
        Dim unzip = NewCompressionTask(CompressionTaskActionEnum.Decompress, "User::Archive", "User::Extracted", package, events)
        Assert.Equal(DTSExecResult.Success, unzip.Execute(package.Connections, package.VariableDispenser, events, Nothing, Nothing))

        Assert.Empty(events.Errors)
        Assert.Equal("hello zip", File.ReadAllText(Path.Combine(extracted, "data.txt")))
    End Sub

    <Fact>
    Public Sub GZip_DecompressKeepsAnExistingFileWhenOverwriteIsOff()
        Dim source = Path.Combine(_folder, "data.txt")
        File.WriteAllText(source, "new data")
        Dim archive = Path.Combine(_folder, "data.gz")
        Dim events As New RecordingEvents()
        Dim gzip As New GZipWrapper() With {.TaskAction = CompressionTaskActionEnum.Compress, .Source = source, .Destination = archive}
        gzip.Execute(events)
        File.WriteAllText(source, "existing data")

        Dim gunzip As New GZipWrapper() With {.TaskAction = CompressionTaskActionEnum.Decompress, .Source = archive, .Destination = source, .OverwriteDestination = False}

        Assert.Throws(Of Exception)(Sub() gunzip.Execute(events))
        Assert.Equal("existing data", File.ReadAllText(source))
    End Sub

    <Fact>
    Public Sub Z_DecompressesIntoAnExistingFolder()
        Dim source = Path.Combine(_folder, "data.txt")
        File.WriteAllText(source, "hello z")
        Dim archive = Path.Combine(_folder, "data.txt.Z")
        Dim extracted = Directory.CreateDirectory(Path.Combine(_folder, "out")).FullName
        Dim events As New RecordingEvents()
        Dim compress As New ZWrapper() With {.TaskAction = CompressionTaskActionEnum.Compress, .Source = source, .Destination = archive}
        compress.Execute(events)

        Dim expand As New ZWrapper() With {.TaskAction = CompressionTaskActionEnum.Decompress, .Source = archive, .Destination = extracted}
        expand.Execute(events)

        Assert.Equal("hello z", File.ReadAllText(Path.Combine(extracted, "data.txt")))
    End Sub

    ''' <summary>
    ''' Validate begins with the licence check, which refuses here; what it keeps after the check
    ''' (connections, variables, events) is stored as it would store them.
    ''' </summary>
    Private Shared Function NewCompressionTask(action As CompressionTaskActionEnum, source As String, destination As String, package As Package, events As IDTSComponentEvents) As CompressionTask.CompressionTask
        Dim task As New CompressionTask.CompressionTask() With {
            .TaskAction = action, .CompressionType = CompressionTypeEnum.Zip,
            .IsSourceVariable = True, .Source = source, .IsDestinationVariable = True, .Destination = destination}
        Dim fields = GetType(CompressionTask.CompressionTask)
        fields.GetField("_componentEvents", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(task, events)
        fields.GetField("_connections", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(task, package.Connections)
        fields.GetField("_variableDispenser", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(task, package.VariableDispenser)
        Return task
    End Function

    <Fact>
    Public Sub Timer_PausesForTheGivenTime()
        Dim task As New TimerTask.TimerTask() With {.TimerSeconds = 1}
        Dim package As New Package()
        Dim events As New RecordingEvents()
        Dim watch = Diagnostics.Stopwatch.StartNew()

        Assert.Equal(DTSExecResult.Success, task.Validate(package.Connections, package.VariableDispenser, events, Nothing))
        Assert.Equal(DTSExecResult.Success, task.Execute(package.Connections, package.VariableDispenser, events, Nothing, Nothing))

        Assert.True(watch.ElapsedMilliseconds >= 900, "paused " & watch.ElapsedMilliseconds & " ms")
    End Sub

    <Fact>
    Public Sub Timer_RefusesAPauseOfZero()
        Dim task As New TimerTask.TimerTask()
        Dim package As New Package()
        Dim events As New RecordingEvents()

        Assert.Equal(DTSExecResult.Failure, task.Validate(package.Connections, package.VariableDispenser, events, Nothing))
        Assert.Contains("greater than zero", events.Errors.Single())
    End Sub

    <Fact>
    Public Sub Timer_ReadsAnExactTimeSetUnderAnotherCulture()
        ' The task is made by a designer set to Thai and runs on a server set to British English.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("th-TH")
        Dim task As New TimerTask.TimerTask() With {.TimerOption = TimerType.ExactDateTime}
        Threading.Thread.CurrentThread.CurrentCulture = culture
        Dim package As New Package()
        Dim events As New RecordingEvents()

        Dim run = Threading.Tasks.Task.Run(Function()
                                               Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
                                               Return task.Execute(package.Connections, package.VariableDispenser, events, Nothing, Nothing)
                                           End Function)

        Assert.True(run.Wait(10000))
        Assert.Equal(DTSExecResult.Success, run.Result)
    End Sub

    <Fact>
    Public Sub Timer_LoadsAStoredTaskThatHasNoTimerFrom()
        Dim doc As New Xml.XmlDocument()
        Call New TimerTask.TimerTask() With {.TimerSeconds = 5}.SaveToXML(doc, Nothing)
        doc.DocumentElement.Attributes.RemoveNamedItem("TimerFrom")
        Dim task As New TimerTask.TimerTask()

        task.LoadFromXML(doc.DocumentElement, Nothing)

        Assert.Equal(5S, task.TimerSeconds)
    End Sub

    <Fact>
    Public Sub FileProperties_SetsTheFilesPropertiesIntoVariables()
        Dim file = Path.Combine(_folder, "report.csv")
        IO.File.WriteAllText(file, "a,b")
        Dim package As New Package()
        package.Variables.Add("Path", False, "User", file)
        package.Variables.Add("Name", False, "User", "")
        package.Variables.Add("Extension", False, "User", "")
        package.Variables.Add("Size", False, "User", 0L)
        package.Variables.Add("Exists", False, "User", False)
        Dim task As New FilePropertiesTask.FileProperties() With {
            .SelectedSourceType = "Variable", .SelectedVariableOrConnectionManager = "User::Path",
            .File_FileName = "User::Name", .File_Extension = "User::Extension", .File_Size = "User::Size", .File_Exists = "User::Exists"}
        Dim events As New RecordingEvents()

        Assert.Equal(DTSExecResult.Success, task.Execute(package.Connections, package.VariableDispenser, events, Nothing, Nothing))

        Assert.Empty(events.Warnings)
        Assert.Equal("report.csv", package.Variables("User::Name").Value)
        Assert.Equal(".csv", package.Variables("User::Extension").Value)
        Assert.Equal(3L, package.Variables("User::Size").Value)
        Assert.Equal(True, package.Variables("User::Exists").Value)
    End Sub
    <Fact>
    Public Sub DownloadFile_SavesWhatTheServerSends()
        Dim port = FreePort()
        Using listener As New Net.HttpListener()
            listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
            listener.Start()
            Dim serve = Threading.Tasks.Task.Run(
                Sub()
                    Dim context = listener.GetContext()
                    Dim body = Text.Encoding.UTF8.GetBytes("payload for " & context.Request.Url.AbsolutePath)
                    context.Response.OutputStream.Write(body, 0, body.Length)
                    context.Response.Close()
                End Sub)
            Dim package As New Package()
            Dim web = package.Connections.Add("HTTP")
            web.ConnectionString = "http://127.0.0.1:" & port & "/"
            Dim target = Path.Combine(_folder, "downloaded.txt")
            Dim task As New HttpDownloadFileTask.HttpDownloadFileTask() With {
                .HttpConnectionManagerName = web.Name, .FileToDownloadURL = "http://127.0.0.1:" & port & "/files/a.txt",
                .LocalFileValue = target, .StopPackageOnFailure = True}
            Dim events As New RecordingEvents()

            Assert.Equal(DTSExecResult.Success, task.Execute(package.Connections, package.VariableDispenser, events, Nothing, Nothing))

            Assert.True(serve.Wait(5000))
            Assert.Empty(events.Errors)
            Assert.Equal("payload for /files/a.txt", File.ReadAllText(target))
        End Using
    End Sub

    Private Shared Function FreePort() As Integer
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Return port
    End Function
End Class
