' Streams rows into a Salesforce Bulk API job over HTTP. InitalizeBulkJob posts a jobInfo document
' and keeps the returned job id and job URL. AddRowDataToJob appends CSV lines to an in-memory
' buffer, and SendBatch posts that buffer as one batch, either as plain CSV or inside a Chilkat
' zip that also holds any byte-array cells, then starts a fresh buffer. GetBatchStatus,
' GetBatchResults and GetJobStatus poll by batch or job id, and Close marks the job closed and
' clears the state, with Dispose calling Close. Every request carries the session id in the
' X-SFDC-Session header and uses the stored proxy when one is set.
Imports Chilkat
Imports System.IO
Imports System.Xml
Imports System.Text
Imports System.Net
Imports System.Globalization
Imports System.Runtime.Serialization
Imports GarbeNix.Common.Wrappers
Imports ZENMEFEN.TaskFactory.SalesForce.Service
Imports ZENMEFEN.TaskFactory.Common

Namespace SalesForceDestination
	''' <summary>
	''' Calls run InitalizeBulkJob first, then AddRowDataToJob and SendBatch as often as needed,
	''' then Close. IsOpen turns true only once a job id has been stored.
	''' </summary>
	Public Class SalesForceBulkJob
		Implements IDisposable

#Region "Constru/Destru and Related Objects/Functions"

		''' <summary>
		''' Takes the session id, host part, proxy and assignment rule id from an already logged-in
		''' SOAP service.
		''' </summary>
		Public Sub New(ByVal service As SforceService)

            ' This registration runs before the null check, so it happens even when service is
            ' Nothing.
            If Not SharedMethods.IsNet45Installed Then
                WebRequest.RegisterPrefix("https://", New Tls12WebRequestCreate())
            End If

            If service Is Nothing Then
                Throw New ArgumentNullException("service")
            End If
            _SessionId = service.SessionHeaderValue.sessionId
            ' Keeps only the text of Url before the first ".salesforce.com", because
            ' InitalizeBulkJob appends that suffix again when it builds the job URL. If Url lacks
            ' that text, IndexOf returns -1 and Substring throws ArgumentOutOfRangeException.
            _ServiceUrl = service.Url.Substring(0, service.Url.IndexOf(".salesforce.com", StringComparison.Ordinal))

            If service.Proxy IsNot Nothing Then
                _proxy = service.Proxy
            End If

            ' The rule id is later sent with insert, update and upsert jobs, but not with delete
            ' jobs.
            If service.AssignmentRuleHeaderValue IsNot Nothing Then
                _AssignmentRuleHeaderId = service.AssignmentRuleHeaderValue.assignmentRuleId
            End If
		End Sub

		''' <summary>
		''' serviceUrl must already end just before ".salesforce.com", as in the other constructor,
		''' since the job URL is built by appending that suffix. No argument is checked here, and no
		''' assignment rule id is set.
		''' </summary>
		Public Sub New(ByVal sessionId As String, ByVal serviceUrl As String, ByVal proxy As IWebProxy)
			_SessionId = sessionId
			_ServiceUrl = serviceUrl
			_proxy = proxy
		End Sub

		''' <summary>
		''' Listeners receive the full request XML and the raw server responses, not just short
		''' messages.
		''' </summary>
		Public Event LogInfo(ByVal info As String)

		Public Sub OnLogInfo(ByVal info As String)
			RaiseEvent LogInfo(info)
		End Sub

		''' <summary>
		''' Dispose(False) does nothing, so the finalizer never makes a network call to close the
		''' job.
		''' </summary>
		Protected Overrides Sub Finalize()
			Dispose(False)
			MyBase.Finalize()
		End Sub

		Public Sub Dispose() Implements IDisposable.Dispose
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub

		''' <summary>
		''' Only the explicit Dispose path reaches Close and posts the Closed state to the server.
		''' </summary>
		Private Sub Dispose(ByVal disposing As Boolean)
			If disposing Then
				Close()
			End If
		End Sub

#End Region

		Private ReadOnly _SessionId As String
		Private ReadOnly _ServiceUrl As String
		Private ReadOnly _proxy As IWebProxy

        Private _useZipCompression As Boolean = False
        Private _tempDirectory As String = String.Empty
        ''' <summary>
        ''' Number of the next byte-array cell, used both as the "#n" cell text and as the zip entry
        ''' name. It restarts at 1 for each new zip.
        ''' </summary>
        Private _i As Integer
        ''' <summary>
        ''' When True, SendBatch writes the zip to _zipFileName on disk and uploads it from there
        ''' instead of from memory.
        ''' </summary>
        Private _useFileAsBuffer As Boolean = False
        Private _zipFileName As String = String.Empty
        ''' <summary>
        ''' Column names written as the CSV header line at the start of every batch.
        ''' </summary>
        Private _SalesForceJobFields() As String
        Friend _SalesForceJobId As String
        ''' <summary>
        ''' Holds the base "…/job" URL while the job is created, then "…/job/{id}" for every later
        ''' call.
        ''' </summary>
        Private _SalesForceJobUrl As String

		Public Function IsOpen() As Boolean
			Return Not String.IsNullOrEmpty(_SalesForceJobId)
		End Function

#Region "Open Methods"

		''' <summary>
		''' The value only chooses the text "Parallel" or "Serial" in the concurrencyMode element.
		''' </summary>
		Public Enum ConcurrencyModeEnum
			Parallel = 1
			[Serial] = 2
		End Enum

		Private _AssignmentRuleHeaderId As String = String.Empty

        ''' <summary>
        ''' Creates the job on the server and prepares the first batch buffer. The fields array
        ''' becomes the header row, so each later row must give its values in the same order.
        ''' </summary>
        Public Sub InitalizeBulkJob(ByVal action As Enums.SalesForceActionTypesEnum, ByVal destinationObject As String, ByVal fields() As String, ByVal externalId As String, Optional ByVal useZipCompression As Boolean = False, Optional ByVal useFileAsBuffer As Boolean = False, Optional ByVal zipTempDirectory As String = "", Optional ByVal concurrencyMode As ConcurrencyModeEnum = ConcurrencyModeEnum.Parallel)
            Dim actionXML As String
            Dim hostUrl = _ServiceUrl
            _SalesForceJobUrl = String.Format(CultureInfo.InvariantCulture, "{0}.salesforce.com/services/async/36.0/job", hostUrl)
            Dim contentType As String = If(useZipCompression, "ZIP_CSV", "CSV")
            Dim sConcurrencyMode As String = CStr(IIf(concurrencyMode = ConcurrencyModeEnum.Parallel, "Parallel", "Serial"))
            ' Empty when no assignment rule id was captured. Otherwise an assignmentRuleId element
            ' is appended after contentType.
            Dim assignmentString As String = CStr(IIf(String.IsNullOrEmpty(_AssignmentRuleHeaderId), "", String.Format(CultureInfo.InvariantCulture, "<assignmentRuleId>{0}</assignmentRuleId>", _AssignmentRuleHeaderId).ToString))
            Dim sfConnection As WebRequest

            Select Case action
                Case Enums.SalesForceActionTypesEnum.Insert
                    actionXML = String.Format(CultureInfo.InvariantCulture, "<?xml version=""1.0"" encoding=""UTF-8""?><jobInfo xmlns=""http://www.force.com/2009/06/asyncapi/dataload""><operation>{0}</operation><object>{1}</object><concurrencyMode>{3}</concurrencyMode><contentType>{2}</contentType>{4}</jobInfo>", "insert", destinationObject, contentType, sConcurrencyMode, assignmentString)
                Case Enums.SalesForceActionTypesEnum.Update
                    actionXML = String.Format(CultureInfo.InvariantCulture, "<?xml version=""1.0"" encoding=""UTF-8""?><jobInfo xmlns=""http://www.force.com/2009/06/asyncapi/dataload""><operation>{0}</operation><object>{1}</object><concurrencyMode>{3}</concurrencyMode><contentType>{2}</contentType>{4}</jobInfo>", "update", destinationObject, contentType, sConcurrencyMode, assignmentString)
                Case Enums.SalesForceActionTypesEnum.Delete
                    ' The delete job document omits the assignment rule element and ignores
                    ' externalId.
                    actionXML = String.Format(CultureInfo.InvariantCulture, "<?xml version=""1.0"" encoding=""UTF-8""?><jobInfo xmlns=""http://www.force.com/2009/06/asyncapi/dataload""><operation>{0}</operation><object>{1}</object><concurrencyMode>{3}</concurrencyMode><contentType>{2}</contentType></jobInfo>", "delete", destinationObject, contentType, sConcurrencyMode)
                Case Enums.SalesForceActionTypesEnum.Upsert
                    ' Only upsert sends externalIdFieldName; note that the format arguments place
                    ' externalId at {3} and the concurrency mode at {4} here.
                    actionXML = String.Format(CultureInfo.InvariantCulture, "<?xml version=""1.0"" encoding=""UTF-8""?><jobInfo xmlns=""http://www.force.com/2009/06/asyncapi/dataload""><operation>{0}</operation><object>{1}</object><externalIdFieldName>{3}</externalIdFieldName><concurrencyMode>{4}</concurrencyMode><contentType>{2}</contentType>{5}</jobInfo>", "upsert", destinationObject, contentType, externalId, sConcurrencyMode, assignmentString)
                Case Else
                    Throw New SalesForceBulkJobFailedException("Unhandled Salesforce action type.")
            End Select

            OnLogInfo("Action XML: " & actionXML)

            sfConnection = WebRequest.Create(_SalesForceJobUrl)
            If _proxy IsNot Nothing Then
                sfConnection.Proxy = _proxy
            End If
            sfConnection.Headers.Add("X-SFDC-Session", _SessionId)
            sfConnection.Method = "POST"
            sfConnection.ContentType = "application/xml; charset=UTF-8"

            ' The body is written to the request stream here, but the POST is not completed until
            ' GetResponse is called below.
            Using outGoingStream = sfConnection.GetRequestStream()
                Dim postData = Encoding.UTF8.GetBytes(actionXML)
                outGoingStream.Write(postData, 0, postData.Length)
            End Using

            Try

                Using sfResponse As WebResponse = sfConnection.GetResponse()
                    Using sfResponseStream = sfResponse.GetResponseStream()
                        Dim xmlDoc As XmlDocument = New XmlDocument
                        xmlDoc.Load(sfResponseStream)
                        OnLogInfo("Job Create Response: " & xmlDoc.OuterXml)
                        Dim nsm = New XmlNamespaceManager(xmlDoc.NameTable)
                        nsm.AddNamespace("bl", "http://www.force.com/2009/06/asyncapi/dataload")
                        ' On success the server returns a jobInfo document, and its id element
                        ' becomes the job id that IsOpen checks.
                        If xmlDoc.SelectSingleNode("/bl:jobInfo/bl:id", nsm) IsNot Nothing Then
                            _SalesForceJobId = xmlDoc.SelectSingleNode("/bl:jobInfo/bl:id", nsm).InnerText
                        Else
                            ' A failure document has error as its root, and its exceptionMessage
                            ' text is raised as the exception message.
                            Dim nlist = xmlDoc.SelectSingleNode("/bl:error/bl:exceptionMessage", nsm)
                            If nlist IsNot Nothing Then
                                Throw New SalesForceBulkJobFailedException(String.Format(CultureInfo.InvariantCulture, "Could not start the bulk job. Error was '{0}'.", nlist.InnerText))
                            End If
                        End If
                        OnLogInfo("Job ID: " & _SalesForceJobId)
                    End Using
                End Using
            Catch exception As WebException
                ' Only HTTP error responses become SalesForceBulkJobFailedException carrying the
                ' server body. Other WebException statuses are rethrown unchanged.
                If exception.Status = WebExceptionStatus.ProtocolError Then
                    ' An HTTP error status surfaces as a ProtocolError WebException, so the
                    ' server's error body becomes the exception message.
                    Throw New SalesForceBulkJobFailedException(New StreamReader(exception.Response.GetResponseStream).ReadToEnd.Trim)
                End If
                Throw
            End Try

            ' These must be set before ResetRecordPrep, which writes the field list into the new
            ' buffer and reads the zip options.
            _SalesForceJobFields = fields
            ' From here on the URL points at this one job, e.g. "…/job/750x0" for job id 750x0,
            ' and batch URLs are built by appending to it.
            _SalesForceJobUrl = _SalesForceJobUrl & String.Format(CultureInfo.InvariantCulture, "/{0}", _SalesForceJobId)
            OnLogInfo("SalesForceJobURL: " & _SalesForceJobUrl)
            _XmlRecords = New StringBuilder()

            _useZipCompression = useZipCompression
            _tempDirectory = zipTempDirectory
            _useFileAsBuffer = useFileAsBuffer

            ResetRecordPrep()
        End Sub

#End Region

		Dim _recordCount As UInteger
		Dim _XmlRecords As StringBuilder
		Dim _CurrentZipFile As Zip

	    ''' <summary>
	    ''' Empties the buffer and writes the header line, e.g. "Id,Name" followed by a newline. In
	    ''' zip mode it also disposes any previous archive and opens a new one, so every batch gets
	    ''' its own zip.
	    ''' </summary>
	    Private Sub ResetRecordPrep()
	        _recordCount = 0
	        _XmlRecords.Length = 0
	        Dim sb As StringBuilder = _XmlRecords.Append((String.Join(",", _SalesForceJobFields) & Environment.NewLine))
	        If _useZipCompression Then
	            If _CurrentZipFile IsNot Nothing Then
	                _CurrentZipFile.Dispose()
	            End If
	            _CurrentZipFile = New Zip()
	            _CurrentZipFile.UnlockComponent("CHILKAT_UNLOCK_CODE")

	            If String.IsNullOrEmpty(_tempDirectory) Then
	                ' Without a configured directory, the user's Personal folder is used for the
	                ' archive and its temp files.
	                _CurrentZipFile.TempDir = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
	            Else
	                _CurrentZipFile.TempDir = _tempDirectory
	            End If

	            ' Only the base name of the new temp file is used, and the empty file is deleted at
	            ' once, so the archive is written as e.g. "tmp1A2B.zip" in TempDir.
	            Dim tempFileName As String = IO.Path.GetTempFileName()
	            File.Delete(tempFileName)
	            _zipFileName = System.IO.Path.Combine(_CurrentZipFile.TempDir, String.Format(CultureInfo.InvariantCulture, "{0}.zip", Path.GetFileNameWithoutExtension(tempFileName)))
	            _CurrentZipFile.NewZip(_zipFileName)
	            ' Byte-array cells in the new batch are numbered again from 1.
	            _i = 1
	        End If
	    End Sub

        ''' <summary>
        ''' Fails with a hint when zip compression is off, since byte-array cells need an archive to
        ''' hold their data.
        ''' </summary>
        Private Sub AddDataToZip([fileName] As String, [record] As Byte())
			If (_CurrentZipFile Is Nothing) Then Throw New SalesForceBulkJobFailedException("You must change the DestinationMode to BulkZip to upload files.")

			Dim zipEntry As ZipEntry = _CurrentZipFile.AppendData([fileName], [record])
			' Each entry is stamped with local time.
			zipEntry.FileDateTime = DateTime.Now
		End Sub

        ''' <summary>
        ''' Nothing is written unquoted as "#N/A". The listed scalars are quoted with inner quotes
        ''' doubled, e.g. a"b becomes "a""b". Quoted values are written in the invariant culture, so
        ''' Double and Decimal always use a dot.
        ''' </summary>
        Private Sub AddColumnToRecord(ByVal col As Object, Optional ByVal wrapColumn As Boolean = True)
            ' Each case appends exactly one cell and exits, and AddRowDataToJob adds the
            ' separating commas.
            If col Is Nothing Then
                col = "#N/A"
                _XmlRecords.Append(Convert.ToString(col))
                Exit Sub
            ElseIf TypeOf col Is String OrElse TypeOf col Is Boolean OrElse TypeOf col Is Integer OrElse TypeOf col Is Double OrElse TypeOf col Is Decimal OrElse TypeOf col Is Int64 OrElse TypeOf col Is Guid OrElse TypeOf col Is Short OrElse TypeOf col Is Single OrElse TypeOf col Is Byte Then

                If col Is Nothing Then
                    col = "#N/A"
                Else
                    If wrapColumn Then
                        col = String.Format(CultureInfo.InvariantCulture, """{0}""", (Convert.ToString(col, CultureInfo.InvariantCulture).Replace("""", """""")))
                    Else
                        ' This path uses the current culture and does not escape quotes. Its only
                        ' caller passes the "#n" placeholder text.
                        col = String.Format(CultureInfo.InvariantCulture, "{0}", Convert.ToString(col))
                    End If
                End If

                _XmlRecords.Append(Convert.ToString(col))
                Exit Sub
            ElseIf TypeOf col Is DateTime Then
                ' The value is not converted to UTC. 'Z' is appended literally, and the invariant
                ' culture keeps ':' as the time separator.
                _XmlRecords.AppendFormat("{0}", Convert.ToDateTime(col).ToString("yyyy-MM-ddTHH:mm:ssZ", CultureInfo.InvariantCulture))
                Exit Sub
            ElseIf TypeOf col Is DateTimeOffset Then
                ' The offset is known, so the value is written as UTC.
                _XmlRecords.AppendFormat("{0}", DirectCast(col, DateTimeOffset).UtcDateTime.ToString("yyyy-MM-ddTHH:mm:ssZ", CultureInfo.InvariantCulture))
                Exit Sub
            Else
                ' Any other type must be a Byte array, or DirectCast
                ' throws. The cell gets "#1", "#2" and so on, unquoted, and the bytes are stored
                ' as zip entries "1", "2" and so on.
                AddColumnToRecord(String.Format(CultureInfo.InvariantCulture, "#{0}", _i), False)
                AddDataToZip(_i.ToString(), DirectCast(col, Byte()))
                _i += 1
                Exit Sub
			End If
        End Sub

		''' <summary>
		''' For example, a row of "a", Nothing and 5 appends the line "a",#N/A,"5" and counts one
		''' record.
		''' </summary>
		Public Sub AddRowDataToJob(ByVal record() As Object)
			' The first cell is written before the loop, so an empty array throws
			' IndexOutOfRangeException. A single-element array writes one cell with no commas.
			AddColumnToRecord(record(0))
			For index = 1 To record.Length - 1
				_XmlRecords.Append(",")
				AddColumnToRecord(record(index))
			Next
			_XmlRecords.Append(Environment.NewLine)
			_recordCount += 1UI
		End Sub

#Region "Close Methods"

		''' <summary>
		''' Returns after logging when no job is open. Rows still in the buffer are not sent by this
		''' method, so SendBatch must run first to keep them.
		''' </summary>
		Public Sub Close()
			OnLogInfo("Closing Job")
			If Not IsOpen() Then Exit Sub
			Dim sfConnection As WebRequest = WebRequest.Create(_SalesForceJobUrl)
			If _proxy IsNot Nothing Then
				sfConnection.Proxy = _proxy
			End If
			sfConnection.Headers.Add("X-SFDC-Session", _SessionId)
			sfConnection.Method = "POST"
			sfConnection.ContentType = "application/xml; charset=UTF-8"
			Const strXML As String = "<?xml version=""1.0"" encoding=""UTF-8""?><jobInfo xmlns=""http://www.force.com/2009/06/asyncapi/dataload""><state>Closed</state></jobInfo>"
			Using sfRequestStream As Stream = sfConnection.GetRequestStream()
				Dim postData As Byte() = Encoding.UTF8.GetBytes(strXML)
				sfRequestStream.Write(postData, 0, postData.Length)
			End Using
			' An HTTP error here throws a raw WebException before the local state below is
			' cleared, so the job still counts as open.
			sfConnection.GetResponse().Close()

			' After this, InitalizeBulkJob must run again before rows are added, since the buffer
			' and field list are gone.
			_SalesForceJobId = String.Empty
			_SalesForceJobFields = Nothing
			_recordCount = 0UI
			_SalesForceJobUrl = String.Empty
			_XmlRecords = Nothing
			If Not _CurrentZipFile Is Nothing Then
				_CurrentZipFile.Dispose()
			End If
		End Sub

#End Region

#Region "Unload Methods"

		''' <summary>
		''' Counts rows added since the last reset, so it drops to zero after each successful
		''' SendBatch.
		''' </summary>
		Public ReadOnly Property RecordsCount() As UInteger
			Get
				Return _recordCount
			End Get
		End Property

#End Region

#Region "Send Info Steps"
        ''' <summary>
        ''' Returns the server's batch id, or an empty string when no rows are buffered, in which
        ''' case nothing is sent. Errors from the upload itself are not wrapped and propagate as
        ''' WebException.
        ''' </summary>
        Public Function SendBatch() As String
            Dim batchInfoId As String = String.Empty

            ' The counter is unsigned, so this test only matches zero.
            If _recordCount <= 0UI Then
                Return batchInfoId
            End If
            OnLogInfo("Sending Batch")
            Dim sfConnection As WebRequest = WebRequest.Create(_SalesForceJobUrl & "/batch")
            sfConnection.Headers.Add("X-SFDC-Session", _SessionId)
            sfConnection.Method = "POST"
            If _proxy IsNot Nothing Then
                sfConnection.Proxy = _proxy
            End If

            If (_useZipCompression) Then
                Const contentType As String = "zip/csv"
                sfConnection.ContentType = contentType
                ' The CSV text becomes the entry "request.txt", placed next to any numbered
                ' byte-array entries from this batch.
                AddDataToZip("request.txt", Encoding.UTF8.GetBytes(_XmlRecords.ToString()))

                Dim stream As Stream

                If Not _useFileAsBuffer Then
                    stream = New MemoryStream(_CurrentZipFile.WriteToMemory())
                Else
                    ' The archive is finished on disk at _zipFileName and then reopened read-only
                    ' as the upload source.
                    _CurrentZipFile.WriteZipAndClose()
                    stream = New FileStream(_zipFileName, FileMode.Open, FileAccess.Read)
                End If

                Using sourceStream = stream
                    Dim bytesInStream As Long = sourceStream.Length
                    ' The upload is copied in chunks of at most 8192 bytes; a 3000-byte zip goes
                    ' in a single read.
                    Dim bytesToRead As Integer = (If((sourceStream.Length < 8192L), Convert.ToInt32(sourceStream.Length), 8192))
                    Dim buffer As Byte() = New Byte(bytesToRead) {}
                    Using sfRequestStream As Stream = sfConnection.GetRequestStream()
                        ' Counts down the bytes read, so the loop stops once the whole stream
                        ' length has been sent.
                        While bytesInStream > 0
                            Dim bytesRead As Integer = sourceStream.Read(buffer, 0, bytesToRead)
                            bytesInStream -= bytesRead
                            sfRequestStream.Write(buffer, 0, bytesRead)
                        End While

                        sfRequestStream.Flush()
                    End Using
                End Using

                Try
                    ' Stream the reponse from Salesforce to prevent
                    ' The underlying connection was closed
                    Threading.Thread.Sleep(1000)

                    ' The disk copy is removed after upload. Any failure in this block, including
                    ' the delete, is swallowed.
                    If _useFileAsBuffer Then
                        File.Delete(_zipFileName)
                    End If
                Catch
                End Try

            Else
                Const contentType As String = "text/csv; charset=UTF-8"
                sfConnection.ContentType = contentType
                Using sfRequestStream As Stream = sfConnection.GetRequestStream()
                    ' Without compression the whole buffer, header included, is sent as UTF-8 CSV
                    ' in one write.
                    Dim postData As Byte() = Encoding.UTF8.GetBytes(_XmlRecords.ToString())
                    sfRequestStream.Write(postData, 0, postData.Length)
                End Using

            End If

            ' now that we have posted the request, we can get repsone and reset what we put in the bulkJobStruct.
            Using sfResponseStream As Stream = sfConnection.GetResponse().GetResponseStream()
                Dim xmlDoc As XmlDocument = New XmlDocument
                xmlDoc.Load(sfResponseStream)
                Dim nsm = New XmlNamespaceManager(xmlDoc.NameTable)
                nsm.AddNamespace("bl", "http://www.force.com/2009/06/asyncapi/dataload")
                ' If the response has no batchInfo id, SelectSingleNode returns Nothing and this
                ' line throws NullReferenceException.
                batchInfoId = xmlDoc.SelectSingleNode("/bl:batchInfo/bl:id", nsm).InnerText
                OnLogInfo("Send Batch Result: " & batchInfoId)
            End Using

            ' The buffer is reset only after a parsed response, so if anything above throws, the
            ' buffered rows and count are kept.
            ResetRecordPrep()
            Return batchInfoId
        End Function

		''' <summary>
		''' Returns the raw response body text without parsing it. HTTP errors are rethrown as
		''' SalesForceBulkJobFailedException carrying the trimmed error body.
		''' </summary>
		Public Function GetBatchResults(ByVal batchId As String) As String
			Dim strDataCheck As WebRequest = WebRequest.Create(String.Format(CultureInfo.InvariantCulture, "{0}/batch/{1}/result", _SalesForceJobUrl, batchId))
			If _proxy IsNot Nothing Then
				strDataCheck.Proxy = _proxy
			End If

            strDataCheck.Headers.Add("X-SFDC-Session", _SessionId)
			strDataCheck.Method = "GET"
			strDataCheck.ContentType = "application/text; charset=UTF-8"

			Try
				Using sfResponseStream As Stream = strDataCheck.GetResponse().GetResponseStream()
					Return (New StreamReader(sfResponseStream).ReadToEnd)
				End Using
			Catch exception As WebException
				If exception.Status = WebExceptionStatus.ProtocolError Then
					' The error response and its reader are disposed once the body has been read
					' into the new exception.
					Using errorResponse As WebResponse = exception.Response
						Using errorReader As New StreamReader(errorResponse.GetResponseStream)
							Throw New SalesForceBulkJobFailedException(errorReader.ReadToEnd.Trim)
						End Using
					End Using
				End If
				Throw
			End Try
		End Function

		''' <summary>
		''' Reads the batch state and the optional stateMessage, which becomes an empty string when
		''' the element is absent.
		''' </summary>
		Public Function GetBatchStatus(ByVal batchId As String) As BatchStatus
			Dim strDataCheck As WebRequest = WebRequest.Create(String.Format(CultureInfo.InvariantCulture, "{0}/batch/{1}", _SalesForceJobUrl, batchId))
			If _proxy IsNot Nothing Then
				strDataCheck.Proxy = _proxy
			End If

            strDataCheck.Headers.Add("X-SFDC-Session", _SessionId)
			strDataCheck.Method = "GET"
			strDataCheck.ContentType = "application/xml; charset=UTF-8"
			Try
				Using sfResponseStream As Stream = strDataCheck.GetResponse().GetResponseStream()
					Dim xmlDoc As XmlDocument = New XmlDocument
					xmlDoc.Load(sfResponseStream)

					OnLogInfo("Batch Status Response: " & xmlDoc.OuterXml)
					Dim nsm = New XmlNamespaceManager(xmlDoc.NameTable)
					nsm.AddNamespace("bl", "http://www.force.com/2009/06/asyncapi/dataload")
					' A response without a state element makes this line throw
					' NullReferenceException.
					Dim state As String = xmlDoc.SelectSingleNode("/bl:batchInfo/bl:state", nsm).InnerText
					Dim stateMessageNode = xmlDoc.SelectSingleNode("/bl:batchInfo/bl:stateMessage", nsm)
					Dim stateMessage As String = String.Empty
					If stateMessageNode IsNot Nothing Then
						stateMessage = stateMessageNode.InnerText
					End If
					OnLogInfo("Batch Status: " & state)
					Return New BatchStatus() With {.State = state, .StateMessage = stateMessage}
				End Using
			Catch exception As WebException
				If exception.Status = WebExceptionStatus.ProtocolError Then
					Throw New SalesForceBulkJobFailedException(New StreamReader(exception.Response.GetResponseStream).ReadToEnd.Trim)
				End If
				Throw
			End Try
		End Function

		''' <summary>
		''' Returns only the state text of the job, read from the jobInfo document at the job URL.
		''' </summary>
		Public Function GetJobStatus() As String
			Dim strDataCheck As WebRequest = WebRequest.Create(_SalesForceJobUrl)
			If _proxy IsNot Nothing Then
				strDataCheck.Proxy = _proxy
			End If

            strDataCheck.Headers.Add("X-SFDC-Session", _SessionId)
			strDataCheck.Method = "GET"
			strDataCheck.ContentType = "application/xml; charset=UTF-8"
			Try
				Using sfResponseStream As Stream = strDataCheck.GetResponse().GetResponseStream()
					Dim xmlDoc As XmlDocument = New XmlDocument
					xmlDoc.Load(sfResponseStream)
					OnLogInfo("Job Status Response: " & xmlDoc.OuterXml)
					Dim nsm = New XmlNamespaceManager(xmlDoc.NameTable)
					nsm.AddNamespace("bl", "http://www.force.com/2009/06/asyncapi/dataload")
					Dim state As String = xmlDoc.SelectSingleNode("/bl:jobInfo/bl:state", nsm).InnerText
					OnLogInfo("Job Status: " & state)
					Return state
				End Using
			Catch exception As WebException
				If exception.Status = WebExceptionStatus.ProtocolError Then
					Throw New SalesForceBulkJobFailedException(New StreamReader(exception.Response.GetResponseStream).ReadToEnd.Trim)
				End If
				Throw
			End Try
		End Function
#End Region
	End Class

	''' <summary>
	''' Carries the server's error text. The protected constructor lets the exception be rebuilt
	''' from serialized data.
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

		Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
			MyBase.New(info, context)
		End Sub
	End Class
End Namespace
