' Streams rows to the Salesforce Bulk API as CSV batches over plain WebRequest calls, and can pack
' each batch, with any binary cell values, into a Chilkat zip. A caller builds the object from a
' session, then calls InitalizeBulkJob, which POSTs a jobInfo document and keeps the returned job
' id. It then adds rows with AddRowDataToJob and flushes them with SendBatch, which posts to the
' job's batch URL and resets the buffer for the next batch. GetBatchStatus, GetBatchResults and
' GetJobStatus read state back, and Close posts a Closed state and clears the job. Every request
' shares _salesForceJobUrl, _sessionId and _proxy, and the row buffer exists only between
' InitalizeBulkJob and Close.
Imports System.Text
Imports System.Net
Imports System.IO
Imports System.Xml
Imports Chilkat
Imports System.Globalization
Namespace SalesForceDestination
Public Class SalesForceBulkJob
    Implements IDisposable
    ''' <summary>
    ''' Only picks the concurrencyMode text written into the job XML; the numeric values are never
    ''' sent.
    ''' </summary>
    Public Enum ConcurrencyModeEnum
        Parallel = 1
        Serial = 2
    End Enum

    Public Event LogInfo(ByVal info As String)

    ''' <summary>
    ''' Every log line in this class goes through here, including the job request XML and the
    ''' job-create, batch-status and job-status response XML.
    ''' </summary>
    Public Sub OnLogInfo(ByVal info As String)
        RaiseEvent LogInfo(info)
    End Sub


    Private ReadOnly _sessionId As String
    Private ReadOnly _serviceUrl As String
    Private ReadOnly _proxy As IWebProxy
    Private _useZipCompression As Boolean = False
    Private _tempZipDirectory As String = String.Empty
    ''' <summary>
    ''' Numbers the binary attachments within the current batch. It restarts at 1 whenever
    ''' InitializeSalesforceBatch opens a new zip, and its value is both the zip entry name and the
    ''' "#n" text written into the CSV cell.
    ''' </summary>
    Private _zipFileCounter As Integer
    Private _useFileAsBuffer As Boolean = False
    Private _zipFilePath As String = String.Empty
    Private _fields() As String
    ''' <summary>
    ''' A non-empty value means the job is open (see IsOpen); Close clears it. Being Friend, other
    ''' code in the same assembly can read it.
    ''' </summary>
    Friend _jobId As String
    ''' <summary>
    ''' Holds the base job URL, then gets "/&lt;jobId&gt;" appended once the job is created; batch
    ''' and status URLs are built on top of it.
    ''' </summary>
    Private _salesForceJobUrl As String
    ''' <summary>
    ''' Counts data rows added since the last batch reset; the header line is not counted.
    ''' </summary>
    Private _recordsCount As UInteger
    Private _rowsBuilder As StringBuilder
    Private _zipFile As Zip
    Private _assignmentRuleId As String = String.Empty


    Public Sub New(ByVal service As SalesForce.Service.SforceService)
        ' On runtimes without .NET 4.5, https requests are routed through a TLS 1.2 request
        ' factory that is registered for the whole application domain, before the null check runs.
        If Not SharedMethods.IsNet45Installed Then
            WebRequest.RegisterPrefix("https://", New GarbeNix.Common.Wrappers.Tls12WebRequestCreate())
        End If
        If service Is Nothing Then
            Throw New ArgumentNullException("service")
        End If
        _sessionId = service.SessionHeaderValue.sessionId
        _serviceUrl = service.Url.Substring(0, service.Url.IndexOf(".salesforce.com", StringComparison.Ordinal))
        If service.Proxy IsNot Nothing Then
            _proxy = service.Proxy
        End If

        ' When set, the assignment rule id is later added to insert, update and upsert job XML.
        If service.AssignmentRuleHeaderValue IsNot Nothing Then
            _assignmentRuleId = service.AssignmentRuleHeaderValue.assignmentRuleId
        End If
    End Sub

    ''' <summary>
    ''' serviceUrl must already end just before ".salesforce.com", as in the other constructor,
    ''' because InitalizeBulkJob appends that suffix. No assignment rule is set through this path.
    ''' </summary>
    Public Sub New(ByVal sessionId As String, ByVal serviceUrl As String, ByVal proxy As IWebProxy)
        _sessionId = sessionId
        _serviceUrl = serviceUrl
        _proxy = proxy

    End Sub

    ''' <summary>
    ''' _zipFile exists only in zip mode, so a binary value fails here with this message otherwise.
    ''' Each entry is stamped with the local time.
    ''' </summary>
    Private Sub AddZipEntry(ByVal name As String, ByVal data As Byte())
        If _zipFile Is Nothing Then
            Throw New SalesForceBulkJobFailedException("You must change the DestinationMode to BulkZip to upload files.")
        End If

        _zipFile.AppendData(name, data).FileDateTime = DateTime.Now
    End Sub


    ''' <summary>
    ''' Starts a new batch. It zeroes the row count, writes the CSV header from _fields and, in zip
    ''' mode, replaces the zip with a fresh one whose entries restart at 1. It is called from
    ''' InitalizeBulkJob and after each sent batch, so _rowsBuilder and _fields must already be set.
    ''' </summary>
    Private Sub InitializeSalesforceBatch()
        _recordsCount = 0
        _rowsBuilder.Length = 0


        ' Header names are joined as they are, with no quoting, unlike data cells.
        _rowsBuilder.Append(String.Join(",", _fields) & System.Environment.NewLine)
        If _useZipCompression Then


            If _zipFile IsNot Nothing Then
                _zipFile.Dispose()
            End If
            _zipFile = New Zip()
            _zipFile.UnlockComponent("CHILKAT_ZIP_UNLOCK_CODE")
            ' An empty directory setting makes the user's Documents folder the zip's temp folder.
            If String.IsNullOrEmpty(_tempZipDirectory) Then
                _zipFile.TempDir = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            Else
                _zipFile.TempDir = _tempZipDirectory
            End If

            ' Path.GetTempFileName creates an empty file in the system temp folder, which is deleted
            ' at once, and only its name is reused. For example, "tmpAB12.tmp" gives "<TempDir>\tmpAB12.zip".
            Dim tempFileName As String = Path.GetTempFileName()
            File.Delete(tempFileName)
            _zipFilePath = Path.Combine(_zipFile.TempDir, String.Format(CultureInfo.InvariantCulture, "{0}.zip", Path.GetFileNameWithoutExtension(tempFileName)))

            ' The zip is only started at this path; when file buffering is on, SendBatch writes it
            ' there and later deletes it.
            _zipFile.NewZip(_zipFilePath)

            _zipFileCounter = 1
        End If
    End Sub

    ''' <summary>
    ''' Appends one CSV cell with no separator. Nothing becomes the bare text #N/A. Scalars are
    ''' written with the invariant culture and, when quoted, have inner quotes doubled, so She said
    ''' "hi" becomes "She said ""hi""". Binary data is written as a "#n" reference to zip entry n.
    ''' </summary>
    Private Sub WriteDataToStringBuilder(ByVal field As Object, Optional ByVal addQuotes As Boolean = True)
        If field Is Nothing Then
            field = "#N/A"
            _rowsBuilder.Append(Convert.ToString(field))
            Return
        End If

        If TypeOf field Is String OrElse TypeOf field Is Boolean OrElse TypeOf field Is Integer OrElse TypeOf field Is Double OrElse TypeOf field Is Decimal OrElse TypeOf field Is Long OrElse TypeOf field Is Guid OrElse TypeOf field Is Short OrElse TypeOf field Is Single OrElse TypeOf field Is Byte Then
            If field Is Nothing Then
                field = "#N/A"
            Else
                If addQuotes Then
                    ' The invariant culture keeps decimals such as 1.5 written with a dot whatever
                    ' the machine's locale, and Boolean values come out as True or False.
                    field = String.Format(CultureInfo.InvariantCulture, """{0}""", Convert.ToString(field, CultureInfo.InvariantCulture).Replace("""", """"""))
                Else
                    field = String.Format(CultureInfo.InvariantCulture, "{0}", Convert.ToString(field))
                End If
            End If


            _rowsBuilder.Append(Convert.ToString(field))
        Else
            If TypeOf field Is DateTime OrElse TypeOf field Is DateTimeOffset Then
                ' T and Z are literal characters in this pattern. A DateTime is written as held,
                ' with no time-zone conversion here; a DateTimeOffset is written as UTC.
                Dim dateValue As DateTime = If(TypeOf field Is DateTimeOffset, DirectCast(field, DateTimeOffset).UtcDateTime, Convert.ToDateTime(field))
                _rowsBuilder.AppendFormat("{0}", dateValue.ToString("yyyy-MM-ddTHH:mm:ssZ", CultureInfo.InvariantCulture))
            Else

                ' Recursing with a string writes the reference unquoted. With the counter at 3 the
                ' cell becomes #3, and the bytes below go into entry "3" of the current batch's
                ' zip.
                WriteDataToStringBuilder(String.Format(CultureInfo.InvariantCulture, "#{0}", _zipFileCounter), False)

                ' Any value that is not Nothing, one of the listed scalar types, a DateTime or a DateTimeOffset must
                ' be a Byte array, or DirectCast throws InvalidCastException. It also needs zip
                ' mode, or AddZipEntry throws.
                AddZipEntry(_zipFileCounter.ToString(), DirectCast(field, Byte()))

                _zipFileCounter += 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes one CSV line of comma-separated cells, ended by Environment.NewLine. record needs at
    ''' least one element, or record(0) throws, and its length is not checked against the header
    ''' fields. It needs InitalizeBulkJob first, since _rowsBuilder is Nothing before that.
    ''' </summary>
    Public Sub AddRowDataToJob(ByVal record As Object())
        WriteDataToStringBuilder(record(0), True)

        For i As Integer = 1 To record.Length - 1
            _rowsBuilder.Append(",")
            WriteDataToStringBuilder(record(i), True)
        Next

        _rowsBuilder.Append(Environment.NewLine)
        ' SendBatch sends nothing while this count is zero.
        _recordsCount += 1
    End Sub

    ''' <summary>
    ''' With no job id held, this only logs and returns, so a second call or a call before
    ''' InitalizeBulkJob makes no request. Rows still buffered and not sent by SendBatch are
    ''' dropped.
    ''' </summary>
    Public Sub Close()
        OnLogInfo("Closing Job")

        If Not IsOpen() Then
            Return
        End If

        Dim req As WebRequest = WebRequest.Create(_salesForceJobUrl)
        If _proxy IsNot Nothing Then
            req.Proxy = _proxy
        End If
        req.Headers.Add("X-SFDC-Session", _sessionId)
        req.Method = "POST"
        req.ContentType = "application/xml; charset=UTF-8"

        Using reqStream As Stream = req.GetRequestStream()
            Dim reqData As Byte() = Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""UTF-8""?>" & "<jobInfo xmlns=""http://www.force.com/2009/06/asyncapi/dataload"">" & "<state>Closed</state>" & "</jobInfo>")

            reqStream.Write(reqData, 0, reqData.Length)
        End Using
        ' The response body is ignored. An error status surfaces as a WebException from
        ' GetResponse before the fields below are cleared, so the job then still counts as open.
        req.GetResponse().Close()


        ' Clearing the job id makes IsOpen false, so later Close or Dispose calls send nothing.
        _jobId = String.Empty
        _fields = Nothing

        _recordsCount = 0
        _salesForceJobUrl = String.Empty
        _rowsBuilder = Nothing

        If _zipFile IsNot Nothing Then
            'Close the file
            _zipFile.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Passing False means the finalizer never calls Close, so no network request runs on the
    ''' finalizer thread.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Dispose(False)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only the explicit Dispose path closes the job, which may make an HTTP request and can throw.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            Close()
            ' free managed resources
        End If
    End Sub

    Public Function IsOpen() As Boolean
        Return Not String.IsNullOrEmpty(_jobId)
    End Function

    Public Sub InitalizeBulkJob(ByVal action As Enums.SalesForceActionTypesEnum, ByVal destinationObject As String, ByVal fields As String(), ByVal externalId As String, Optional ByVal useZipCompression As Boolean = False, Optional ByVal useFileAsBuffer As Boolean = False, Optional ByVal zipTempDirectory As String = "", Optional ByVal concurrencyMode As ConcurrencyModeEnum = ConcurrencyModeEnum.Parallel)
        Dim serviceUrl As String = _serviceUrl

        _salesForceJobUrl = String.Format(CultureInfo.InvariantCulture, "{0}.salesforce.com/services/async/36.0/job", serviceUrl)

        ' The job's content type must match what SendBatch later sends: ZIP_CSV jobs get "zip/csv"
        ' batches and CSV jobs get "text/csv".
        Dim contentType As String = If(useZipCompression, "ZIP_CSV", "CSV")
        Dim strConcurrencyMode As String = Convert.ToString(IIf(concurrencyMode = ConcurrencyModeEnum.Parallel, "Parallel", "Serial"))
        ' Empty when no rule id is held, so the element is left out; the delete XML never includes
        ' it.
        Dim assignmentRule As String = IIf(String.IsNullOrEmpty(_assignmentRuleId), "", String.Format(CultureInfo.InvariantCulture, _
                                                            "<assignmentRuleId>{0}</assignmentRuleId>", _assignmentRuleId)).ToString
        Dim reqXml As String

        ' Values are placed into the XML with String.Format as they are; no XML escaping is done
        ' on the object name or external id.
        Select Case action
            Case Enums.SalesForceActionTypesEnum.Insert
                reqXml = String.Format(CultureInfo.InvariantCulture, "<?xml version=""1.0"" encoding=""UTF-8""?>" _
                & "<jobInfo xmlns=""http://www.force.com/2009/06/asyncapi/dataload"">" _
                & "<operation>{0}</operation>" _
                & "<object>{1}</object>" _
                & "<concurrencyMode>{3}</concurrencyMode>" _
                 & "<contentType>{2}</contentType>{4}</jobInfo>", "insert", destinationObject, contentType, strConcurrencyMode, assignmentRule)
            Case Enums.SalesForceActionTypesEnum.Update
                reqXml = String.Format(CultureInfo.InvariantCulture, "<?xml version=""1.0"" encoding=""UTF-8""?>" _
                & "<jobInfo xmlns=""http://www.force.com/2009/06/asyncapi/dataload"">" _
                & "<operation>{0}</operation>" _
                & "<object>{1}</object>" _
                & "<concurrencyMode>{3}</concurrencyMode>" _
                 & "<contentType>{2}</contentType>{4}</jobInfo>", "update", destinationObject, contentType, strConcurrencyMode, assignmentRule)
            Case Enums.SalesForceActionTypesEnum.Delete
                reqXml = String.Format(CultureInfo.InvariantCulture, "<?xml version=""1.0"" encoding=""UTF-8""?>" _
                               & "<jobInfo xmlns=""http://www.force.com/2009/06/asyncapi/dataload"">" _
                               & "<operation>{0}</operation>" _
                               & "<object>{1}</object>" _
                               & "<concurrencyMode>{3}</concurrencyMode>" _
                                & "<contentType>{2}</contentType></jobInfo>", "delete", destinationObject, contentType, strConcurrencyMode)
            ' Only upsert uses externalId, as the externalIdFieldName element; the other
            ' operations ignore it.
            Case Enums.SalesForceActionTypesEnum.Upsert
                reqXml = String.Format(CultureInfo.InvariantCulture, "<?xml version=""1.0"" encoding=""UTF-8""?>" _
                                              & "<jobInfo xmlns=""http://www.force.com/2009/06/asyncapi/dataload"">" _
                                              & "<operation>{0}</operation>" _
                                              & "<object>{1}</object>" _
                                              & "<externalIdFieldName>{3}</externalIdFieldName>" _
                                              & "<concurrencyMode>{4}</concurrencyMode>" _
                                               & "<contentType>{2}</contentType>{5}</jobInfo>", "upsert", destinationObject, contentType, externalId, strConcurrencyMode, assignmentRule)

            Case Else
                Throw New SalesForceBulkJobFailedException("Unhandled Salesforce action type.")
        End Select

        OnLogInfo("Action XML: " + reqXml)

        Dim req As WebRequest = WebRequest.Create(_salesForceJobUrl)
        If _proxy IsNot Nothing Then
            req.Proxy = _proxy
        End If

        req.Headers.Add("X-SFDC-Session", _sessionId)
        req.Method = "POST"
        req.ContentType = "application/xml; charset=UTF-8"

        Using reqStream As Stream = req.GetRequestStream()
            Dim reqData As Byte() = Encoding.UTF8.GetBytes(reqXml)
            reqStream.Write(reqData, 0, reqData.Length)
        End Using
        ' Only reading the response is guarded. A ProtocolError (an HTTP error status) is rethrown
        ' as SalesForceBulkJobFailedException carrying the trimmed response body, and other
        ' WebExceptions propagate unchanged.
        Try


            Using resp As WebResponse = req.GetResponse()
                Using respStream As Stream = resp.GetResponseStream()
                    Dim respXmlDoc As New XmlDocument()
                    ' With no resolver, external references in the response XML are not fetched.
                    respXmlDoc.XmlResolver = Nothing
                    respXmlDoc.Load(respStream)

                    OnLogInfo("Job Create Response: " & respXmlDoc.OuterXml)

                    Dim nsmgr As New XmlNamespaceManager(respXmlDoc.NameTable)
                    nsmgr.AddNamespace("bl", "http://www.force.com/2009/06/asyncapi/dataload")

                    ' A successful reply is a jobInfo with an id; an error reply is an error
                    ' element whose exceptionMessage is raised as the failure text.
                    If respXmlDoc.SelectSingleNode("/bl:jobInfo/bl:id", nsmgr) IsNot Nothing Then
                        _jobId = respXmlDoc.SelectSingleNode("/bl:jobInfo/bl:id", nsmgr).InnerText
                    Else
                        Dim errorNode As System.Xml.XmlNode = respXmlDoc.SelectSingleNode("/bl:error/bl:exceptionMessage", nsmgr)
                        If errorNode IsNot Nothing Then
                            Throw New SalesForceBulkJobFailedException(String.Format(CultureInfo.InvariantCulture, "Could not start the bulk job. Error was '{0}'.", errorNode.InnerText))
                        End If
                    End If
                    OnLogInfo("Job ID: " & _jobId)

                End Using
            End Using
        Catch ex As WebException
            If ex.Status = WebExceptionStatus.ProtocolError Then
                Throw New SalesForceBulkJobFailedException(New StreamReader(ex.Response.GetResponseStream()).ReadToEnd().Trim())
            Else
                Throw
            End If
        End Try

        ' Fields and options are stored only after the job request has been answered, so an
        ' exception above leaves the previous settings in place.
        _fields = fields
        _salesForceJobUrl = _salesForceJobUrl + String.Format(CultureInfo.InvariantCulture, _
                  "/{0}", _jobId)
        OnLogInfo("SalesForceJobURL: " + _salesForceJobUrl)



        ' A new buffer must exist before InitializeSalesforceBatch writes the header into it.
        _rowsBuilder = New StringBuilder()

        _useZipCompression = useZipCompression
        _tempZipDirectory = zipTempDirectory
        _useFileAsBuffer = useFileAsBuffer

        InitializeSalesforceBatch()

    End Sub

    ''' <summary>
    ''' Sends the buffered rows as one batch and returns the batch id from the batchInfo reply. It
    ''' returns an empty string, with no request, when no rows were added since the last reset.
    ''' Since the buffer resets afterwards, the caller sets batch size by when it calls this.
    ''' </summary>
    Public Function SendBatch() As String
        Dim batchId As String = String.Empty
        If _recordsCount <= 0 Then
            Return batchId
        End If

        OnLogInfo("Sending Batch")


        Dim req As WebRequest = WebRequest.Create(_salesForceJobUrl + "/batch")
        req.Headers.Add("X-SFDC-Session", _sessionId)
        req.Method = "POST"

        If _proxy IsNot Nothing Then
            req.Proxy = _proxy
        End If

        If _useZipCompression Then
            req.ContentType = "zip/csv"

            ' In zip mode the CSV becomes entry "request.txt", alongside the numbered binary
            ' entries added by WriteDataToStringBuilder.
            AddZipEntry("request.txt", Encoding.UTF8.GetBytes(_rowsBuilder.ToString()))

            Dim zipStream As Stream

            ' Without file buffering the whole zip is built in memory; with it, the zip is written
            ' to _zipFilePath and read back from disk.
            If Not _useFileAsBuffer Then
                zipStream = New MemoryStream(_zipFile.WriteToMemory())
            Else
                'Close the file
                _zipFile.WriteZipAndClose()

                zipStream = New FileStream(_zipFilePath, FileMode.Open, FileAccess.Read)
            End If

            Using zipStream

                Dim bytesRead As Long
                ' Copies at most 8192 bytes per read. A 3000-byte zip goes in one read, and a
                ' 20000-byte zip in reads of 8192, 8192 and 3616, while bytesRead tracks the bytes
                ' still to send.
                Dim bytesPerRead As Integer = If(zipStream.Length < 8192, Convert.ToInt32(zipStream.Length), 8192)
                Dim buf As Byte() = New Byte(bytesPerRead) {}
                bytesRead = zipStream.Length

                Using reqStream As Stream = req.GetRequestStream()
                    Do While bytesRead > 0
                        Dim i As Integer = zipStream.Read(buf, 0, bytesPerRead)
                        bytesRead -= i
                        reqStream.Write(buf, 0, i)
                    Loop
                    reqStream.Flush()
                End Using

            End Using
            Try
                ' Waits one second, then deletes the buffered zip file; any error from the delete
                ' is swallowed and the file stays.
                System.Threading.Thread.Sleep(1000)
                If _useFileAsBuffer Then
                    File.Delete(_zipFilePath)
                End If
            Catch

            End Try


        Else
            req.ContentType = "text/csv; charset=UTF-8"

            Using reqStream As Stream = req.GetRequestStream()
                Dim reqData As Byte() = Encoding.UTF8.GetBytes(_rowsBuilder.ToString())
                reqStream.Write(reqData, 0, reqData.Length)
            End Using
        End If

        ' Unlike the other requests, an HTTP error here surfaces as a raw WebException rather than
        ' SalesForceBulkJobFailedException.
        Using respStream As Stream = req.GetResponse().GetResponseStream()
            Dim respXmlDoc As New XmlDocument()
            respXmlDoc.XmlResolver = Nothing
            respXmlDoc.Load(respStream)


            Dim nsmgr As New XmlNamespaceManager(respXmlDoc.NameTable)
            nsmgr.AddNamespace("bl", "http://www.force.com/2009/06/asyncapi/dataload")

            batchId = respXmlDoc.SelectSingleNode("/bl:batchInfo/bl:id", nsmgr).InnerText
            OnLogInfo("Send Batch Result: " & batchId)

        End Using

        ' Resets only after a batch id was read, so a failed send leaves the rows buffered.
        InitializeSalesforceBatch()

        Return batchId
    End Function

    ''' <summary>
    ''' Returns the batch result body as raw text, unparsed. HTTP error statuses become
    ''' SalesForceBulkJobFailedException with the trimmed body, and other WebExceptions propagate.
    ''' </summary>
    Public Function GetBatchResults(ByVal batchId As String) As String
        Dim req As WebRequest = WebRequest.Create(String.Format(CultureInfo.InvariantCulture, "{0}/batch/{1}/result", _salesForceJobUrl, batchId))
        If _proxy IsNot Nothing Then
            req.Proxy = _proxy
        End If
        req.Headers.Add("X-SFDC-Session", _sessionId)
        req.Method = "GET"
        req.ContentType = "application/text; charset=UTF-8"
        Try

            Using resp As WebResponse = req.GetResponse()
                Using respStream As Stream = resp.GetResponseStream()
                    Return (New StreamReader(respStream)).ReadToEnd()
                End Using
            End Using
        Catch ex As WebException
            If ex.Status = WebExceptionStatus.ProtocolError Then
                ' This path disposes the error response and its reader; the other methods read
                ' ex.Response without disposing it.
                Using errorResponse As WebResponse = ex.Response
                    Using errorReader As New StreamReader(errorResponse.GetResponseStream())
                        Throw New SalesForceBulkJobFailedException(errorReader.ReadToEnd().Trim())
                    End Using
                End Using
            Else
                Throw
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reads a batch's state and optional stateMessage; a missing message gives an empty string.
    ''' Both strings are returned as the server sends them, with no mapping to an enum.
    ''' </summary>
    Public Function GetBatchStatus(ByVal batchId As String) As BatchStatus


        Dim req As WebRequest = WebRequest.Create(String.Format(CultureInfo.InvariantCulture, "{0}/batch/{1}", _salesForceJobUrl, batchId))
        If _proxy IsNot Nothing Then
            req.Proxy = _proxy
        End If
        req.Headers.Add("X-SFDC-Session", _sessionId)
        req.Method = "GET"
        req.ContentType = "application/xml; charset=UTF-8"
        Try


            Using resp As WebResponse = req.GetResponse()
                Using respStream As Stream = resp.GetResponseStream()
                    Dim respXmlDoc As New XmlDocument()
                    respXmlDoc.XmlResolver = Nothing
                    respXmlDoc.Load(respStream)

                    OnLogInfo("Batch Status Response: " & respXmlDoc.OuterXml)

                    Dim nsmgr As New XmlNamespaceManager(respXmlDoc.NameTable)
                    nsmgr.AddNamespace("bl", "http://www.force.com/2009/06/asyncapi/dataload")

                    Dim strState As String = respXmlDoc.SelectSingleNode("/bl:batchInfo/bl:state", nsmgr).InnerText
                    Dim messageNode As XmlNode = respXmlDoc.SelectSingleNode("/bl:batchInfo/bl:stateMessage", nsmgr)
                    Dim strStateMessage As String = String.Empty

                    If messageNode IsNot Nothing Then
                        strStateMessage = messageNode.InnerText
                    End If

                    OnLogInfo("Batch Status: " & strState)

                    Return New BatchStatus With {
                        .State = strState,
                        .StateMessage = strStateMessage
                    }
                End Using
            End Using
        Catch ex As WebException
            If ex.Status = WebExceptionStatus.ProtocolError Then
                Throw New SalesForceBulkJobFailedException(New StreamReader(ex.Response.GetResponseStream()).ReadToEnd().Trim())
            Else
                Throw
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the job's state text from its jobInfo, read from the job URL that holds the id, so
    ''' it needs an open job.
    ''' </summary>
    Public Function GetJobStatus() As String

        Dim req As WebRequest = WebRequest.Create(_salesForceJobUrl)
        If _proxy IsNot Nothing Then
            req.Proxy = _proxy
        End If

        req.Headers.Add("X-SFDC-Session", _sessionId)
        req.Method = "GET"
        req.ContentType = "application/xml; charset=UTF-8"
        Try
            Using resp As WebResponse = req.GetResponse()
                Using respStream As Stream = resp.GetResponseStream()

                    Dim respXmlDoc As New XmlDocument()
                    respXmlDoc.XmlResolver = Nothing
                    respXmlDoc.Load(respStream)

                    OnLogInfo("Job Status Response: " & respXmlDoc.OuterXml)

                    Dim nsmgr As New XmlNamespaceManager(respXmlDoc.NameTable)
                    nsmgr.AddNamespace("bl", "http://www.force.com/2009/06/asyncapi/dataload")

                    Dim strState As String = respXmlDoc.SelectSingleNode("/bl:jobInfo/bl:state", nsmgr).InnerText

                    OnLogInfo("Job Status: " & strState)

                    Return strState

                End Using
            End Using
        Catch ex As WebException
            If ex.Status = WebExceptionStatus.ProtocolError Then
                Throw New SalesForceBulkJobFailedException(New StreamReader(ex.Response.GetResponseStream()).ReadToEnd().Trim())
            Else
                Throw
            End If
        End Try

    End Function

    ''' <summary>
    ''' Counts only rows in the current unsent batch; it returns to zero after each SendBatch and on
    ''' Close, so it is not a job total.
    ''' </summary>
    Public ReadOnly Property RecordsCount() As UInteger
        Get
            Return _recordsCount
        End Get
    End Property


End Class

''' <summary>
''' Marked Serializable and given the protected serialization constructor, so the exception can be
''' serialized; its message usually holds a trimmed Salesforce error body.
''' </summary>
<Serializable()> _
Public Class SalesForceBulkJobFailedException
    Inherits Exception
    Public Sub New()
    End Sub


    Public Sub New(ByVal message As String, ByVal innerException As Exception)
        MyBase.New(message, innerException)
    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub

    Protected Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class
End Namespace
