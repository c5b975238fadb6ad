' Connection manager for the DTS runtime that opens a SQLite cache database, either in memory or
' in a file, and answers lookups against a table named table1 in it. Settings arrive through the
' connection string and through LoadFromXML, which also fills the column list and the
' name-to-index map that result conversion depends on. Before searching, one of two initializers
' turns the stored filter criteria into a parameterized WHERE clause, builds one shared SQLite
' command and probes that the table exists. ExecuteConnectedSearch and
' ExecuteSearch/ExecuteSearchByColumn then bind values into that command, read matching rows
' ordered by the hidden key and apply the multiple-match policy. One lock object serializes
' initialization and searches because they share the command and query text.
Imports System.Data
Imports System.ComponentModel
Imports System.Security.Cryptography
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Data.OleDb
Imports System.Data.Common
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports System.Linq
Imports System.IO
Imports System.Data.SqlClient


Namespace AdvancedLookupCacheConnectionManager

    ''' <summary>
    ''' Connection manager registered with the DTS runtime under the connection type
    ''' AdvancedLookupCache; it persists its own settings through IDTSComponentPersist and keeps one
    ''' SQLite connection and one search command per instance.
    ''' </summary>
    <DtsConnection(ConnectionType:="AdvancedLookupCache", Description:="Connection manager for Task Factory Advanced Lookup Cache", DisplayName:="TF Advanced Lookup Cache Connection Manager", LocalizationType:=GetType(AdvancedLookupCacheConnectionManager), ConnectionContact:="Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.vendor.example;support@vendor.example", UITypeName:="ZENMEFEN.TaskFactory.AdvancedLookupCacheConnectionManager.UI.AdvancedLookupCacheConnectionManagerUI, ZENMEFEN.TaskFactory100.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39")> _
    <EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
    Public Class AdvancedLookupCacheConnectionManager
        Inherits ConnectionManagerBase
        Implements IDTSComponentPersist

#Region "Member Variables"
        ''' <summary>
        ''' Single cached connection, created and opened by the first GetConnection call and
        ''' returned unchanged afterwards.
        ''' </summary>
        Private _mConn As DbConnection
        ''' <summary>
        ''' Set once the disconnected search has built its command; ExecuteSearchByColumn checks it
        ''' so setup happens lazily on first use.
        ''' </summary>
        Private _mIsDisconnectedSearchInitialized As Boolean = False
        ''' <summary>
        ''' Data layer wrapped around _mConn; GetConnection creates it whenever it is missing, even
        ''' when a connection already exists.
        ''' </summary>
        Private _mDataLayer As IAdvancedLookupConnectDataLayer
        ''' <summary>
        ''' Guards the shared _mCommand, _mSearchQuery and the in-place filter rewriting, since each
        ''' search binds its values on the one command before reading.
        ''' </summary>
        Private ReadOnly _mSyncLockObject As New Object()
        ''' <summary>
        ''' Full select text, empty until an initializer runs. InitializeSearchSqlite returns early
        ''' when this is non-empty, so whichever initializer runs first decides the query.
        ''' </summary>
        Private _mSearchQuery As String = ""
        Private ReadOnly _mBaseSearchQuery As String = "select {0} from table1 where "
        ''' <summary>
        ''' Rows come back in ascending key order, so Use_First_Value and Use_Last_Value pick the
        ''' lowest and highest key among the matches. PrimaryKeyName is a constant, so using it here
        ''' before its declaration is valid.
        ''' </summary>
        Private ReadOnly _orderByStatement As String = String.Format(" order by {0} asc", PrimaryKeyName)
        ''' <summary>
        ''' The one command reused for the existence probe and every search; its parameters are
        ''' created once and only their values change per search.
        ''' </summary>
        Private _mCommand As DbCommand
        ''' <summary>
        ''' Column name that both readers skip, so search results hold only cache columns.
        ''' </summary>
        Private Const PrimaryKeyName As String = "ThePrimaryKey__"
        ''' <summary>
        ''' Maps a column name to its position in _mColumns. Only LoadFromXML fills it, and result
        ''' conversion looks up every returned field here, so a name missing from the map throws
        ''' KeyNotFoundException; the default string comparer is case-sensitive.
        ''' </summary>
        Private ReadOnly _mColumnsToIndexes As Dictionary(Of String, Integer)
        Private _mDataTable As DataTable
        Private _CaseSensitiveComparison As Boolean
        Private _UseCustomQuery As Boolean
        Private _mUseCustomCachePath As Boolean = False
        ''' <summary>
        ''' Column definitions; UseAsOutput decides which columns enter the select list and
        ''' therefore the search results.
        ''' </summary>
        Private _mColumns As New List(Of AdvancedLookupColumn)
        Private _mFilterCriteria As String = String.Empty
        Private _DebugMode As Boolean
        Private _ComponentMetadata As IDTSComponentMetaData100
        Private _mInputParameters As New List(Of InputParameter)
        ''' <summary>
        ''' One LIKE form detected for the whole criteria; during connected searches every non-empty
        ''' bound value is wrapped with % in that form.
        ''' </summary>
        Private _mLikeStatementType As LikeStatementType = LikeStatementType.None

        ''' <summary>
        ''' True selects an in-memory SQLite database; False makes GetConnection use a file and lets
        ''' ReleaseConnection delete it.
        ''' </summary>
        Private _mUseMemoryCache As Boolean = True
        ''' <summary>
        ''' Decides what a search returns when several rows match: the first row, the last row or an
        ''' error.
        ''' </summary>
        Private _mMultipleMatchPolicy As Enums.LookupCacheMultipleMatchPolicy = Enums.LookupCacheMultipleMatchPolicy.Use_First_Value

        ''' <summary>
        ''' Cache file path; GetConnection may overwrite it with the memory name or a generated path
        ''' depending on the cache flags.
        ''' </summary>
        Private _mCacheDatabaseFileName As String = String.Empty

#End Region

#Region "Constructors"
        ''' <summary>
        ''' Only the data table and the column index map are created here; the column and parameter
        ''' lists start from their field initializers until LoadFromXML replaces them.
        ''' </summary>
        Public Sub New()
            _mDataTable = New DataTable()
            _mColumnsToIndexes = New Dictionary(Of String, Integer)
        End Sub
#End Region

#Region "General Connection Manager Functions"

        ''' <summary>
        ''' Loads the XML.  This is called by the DTS Runtime. 
        ''' </summary>
        ''' <param name="node">Xml node.</param>
        ''' <param name="infoEvents">Event sink to pass warning, information or error events to.</param>
        ''' <remarks>This loads information from the <paramref name="node">XmlNode</paramref>.</remarks>
        Public Sub LoadFromXML(ByVal node As System.Xml.XmlElement, ByVal infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.LoadFromXML
            ' Assigning through the ConnectionString property also restores the cache options
            ' encoded in the string.
            Dim nodeConnectionString = node.Attributes.GetNamedItem("ConnectionString")

            If nodeConnectionString IsNot Nothing Then
                Me.ConnectionString = nodeConnectionString.Value
            End If

            Dim nodeColumns = node.Attributes.GetNamedItem("Columns")
            If nodeColumns IsNot Nothing Then
                _mColumns = SharedMethods.DeserializeListObject(Of AdvancedLookupColumn)(nodeColumns.Value)

                ' Index entries mirror list positions, so _mColumnsToIndexes(name) finds the
                ' definition for a result field; a repeated column name makes Dictionary.Add throw
                ' ArgumentException.
                For i = 0 To _mColumns.Count - 1
                    Dim column = _mColumns(i)
                    _mColumnsToIndexes.Add(column.Name, i)
                Next

            End If


            ' The order of this list matters: ExecuteSearchByColumn binds positional values to
            ' these parameters in list order.
            Dim nodeInputParameters = node.Attributes.GetNamedItem("InputParameters")
            If nodeInputParameters IsNot Nothing Then
                _mInputParameters = SharedMethods.DeserializeListObject(Of InputParameter)(nodeInputParameters.Value)
            End If

            ' Stored as written; rewriting into runnable SQL happens only when a search is
            ' initialized.
            Dim nodeFilterCriteria = node.Attributes.GetNamedItem("FilterCriteria")
            If nodeFilterCriteria IsNot Nothing Then
                _mFilterCriteria = nodeFilterCriteria.Value
            End If

        End Sub

        ''' <summary>
        ''' Saves the XML.  This is called by the DTS Runtime.
        ''' </summary>
        ''' <param name="doc">Xml document.</param>
        ''' <param name="infoEvents">Event sink to pass warning, information or error events to.</param>
        ''' <remarks>This saves information to the <paramref name="doc">Document</paramref>.</remarks>
        Public Sub SaveToXML(ByVal doc As System.Xml.XmlDocument, ByVal infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.SaveToXML

            ' Create the root element with the type name as the name.
            Dim elementName As String = Me.GetType().Name

            ' The root element carries the type name with no namespace, and each setting becomes
            ' an attribute whose name LoadFromXML reads back.
            Dim element As System.Xml.XmlElement = doc.CreateElement(String.Empty, elementName, String.Empty)
            doc.AppendChild(element)

            ' The getter rebuilds this text from the current properties, so the saved value
            ' reflects the cache options rather than whatever string was last assigned.
            Dim attrConnStr As System.Xml.XmlAttribute = doc.CreateAttribute("ConnectionString")
            attrConnStr.Value = Me.ConnectionString
            element.Attributes.Append(attrConnStr)

            Dim attrColumns As System.Xml.XmlAttribute = doc.CreateAttribute("Columns")
            ' Lists go through the same SharedMethods helper pair that LoadFromXML uses to
            ' deserialize them.
            attrColumns.Value = SharedMethods.SerializeListObject(Of AdvancedLookupColumn)(_mColumns)
            element.Attributes.Append(attrColumns)

            Dim attrInputParameters As System.Xml.XmlAttribute = doc.CreateAttribute("InputParameters")
            attrInputParameters.Value = SharedMethods.SerializeListObject(Of InputParameter)(_mInputParameters)
            element.Attributes.Append(attrInputParameters)

            Dim attrFilterCriteria As System.Xml.XmlAttribute = doc.CreateAttribute("FilterCriteria")
            ' Saves the field's current text, which after a search initialization is the rewritten
            ' criteria.
            attrFilterCriteria.Value = Me._mFilterCriteria
            element.Attributes.Append(attrFilterCriteria)

        End Sub


        ''' <summary>
        ''' Returns the one cached connection; the transaction argument is not used, and repeated
        ''' calls hand back the same object.
        ''' </summary>
        Public Overrides Function AcquireConnection(ByVal txn As Object) As Object
            Return Me.GetConnection()
        End Function

        Public Overrides Sub ReleaseConnection(ByVal connection As Object)
            Try

                ' Cleanup happens only when called with Nothing and a file-backed cache; the file
                ' named in CacheDatabaseFileName is then deleted if it exists, while a non-null
                ' argument leaves everything as is.
                If connection Is Nothing Then
                    If (Me._mUseMemoryCache = False AndAlso System.IO.File.Exists(Me._mCacheDatabaseFileName)) Then
                        System.IO.File.Delete(Me._mCacheDatabaseFileName)
                    End If
                End If

            Catch exp As Exception

            End Try
        End Sub

        <TaskProperty()> _
        Public Property CaseSensitiveComparison() As Boolean
            Get
                Return _CaseSensitiveComparison
            End Get
            Set(ByVal value As Boolean)
                _CaseSensitiveComparison = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property UseCustomQuery() As Boolean
            Get
                Return _UseCustomQuery
            End Get
            Set(ByVal value As Boolean)
                _UseCustomQuery = value
            End Set
        End Property


        ''' <summary>
        ''' The getter builds the text from this object through PropertyPersister instead of
        ''' returning the base value; the setter stores the text and then copies the encoded options
        ''' into the properties.
        ''' </summary>
        Public Overrides Property ConnectionString() As String
            Get
                Return PropertyPersister.PersistObjectToConnectionString(Me)
            End Get
            Set(ByVal value As String)
                MyBase.ConnectionString = value
                HydrateObjectWithConnectionString(value)
            End Set
        End Property


        <TaskProperty()> _
        Public Property UseCustomCachePath() As Boolean
            Get
                Return _mUseCustomCachePath
            End Get
            Set(ByVal value As Boolean)
                _mUseCustomCachePath = value
            End Set
        End Property

        ''' <summary>
        ''' Replacing the list does not rebuild _mColumnsToIndexes, which stays as LoadFromXML built
        ''' it, yet searches index into this list through that map.
        ''' </summary>
        Public Property Columns() As List(Of AdvancedLookupColumn)
            Get
                Return _mColumns
            End Get
            Set(ByVal value As List(Of AdvancedLookupColumn))
                _mColumns = value
            End Set
        End Property

        Public Property FilterCriteria() As String
            Get
                Return _mFilterCriteria
            End Get
            Set(ByVal value As String)
                _mFilterCriteria = value
            End Set
        End Property

        <EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
        Public Property CacheDataTable() As DataTable
            Get
                Return _mDataTable
            End Get
            Set(ByVal value As DataTable)
                _mDataTable = value
            End Set
        End Property

        <EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
        Public ReadOnly Property OutputColumns() As List(Of AdvancedLookupColumn)
            Get
                ' Builds a new list on each call with only the UseAsOutput columns in list order;
                ' a null column list gives an empty list.
                Dim outputColumnList As New List(Of AdvancedLookupColumn)

                If (_mColumns IsNot Nothing) Then

                    For Each column In _mColumns
                        If column.UseAsOutput Then
                            outputColumnList.Add(column)
                        End If
                    Next
                End If

                Return outputColumnList
            End Get
        End Property


        <EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
        Public Property DebugMode() As Boolean
            Get
                Return _DebugMode
            End Get
            Set(ByVal value As Boolean)
                _DebugMode = value
            End Set
        End Property


        ''' <summary>
        ''' A value set here is kept only while a connection exists; the GetConnection call that
        ''' first opens the connection replaces it.
        ''' </summary>
        <EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
        Public Property DataLayer() As IAdvancedLookupConnectDataLayer
            Get
                Return _mDataLayer
            End Get
            Set(ByVal value As IAdvancedLookupConnectDataLayer)
                _mDataLayer = value
            End Set
        End Property


        ''' <summary>
        ''' When set together with DebugMode, WriteDebugInformation reports through this metadata's
        ''' FireInformation.
        ''' </summary>
        <EditorBrowsable(ComponentModel.EditorBrowsableState.Never)> _
        Public Property ComponentMetadata() As IDTSComponentMetaData100
            Get
                Return _ComponentMetadata
            End Get
            Set(ByVal value As IDTSComponentMetaData100)
                _ComponentMetadata = value
            End Set
        End Property

        ''' <summary>
        ''' Positional parameter definitions for ExecuteSearchByColumn; each ParameterName is looked
        ''' up on the command with an @ prefix.
        ''' </summary>
        Public Property InputParameters() As List(Of InputParameter)
            Get
                Return _mInputParameters
            End Get
            Set(ByVal value As List(Of InputParameter))
                _mInputParameters = value
            End Set
        End Property

#End Region

        Private Sub HydrateObjectWithConnectionString(ByVal value As String)

            ' Nothing or empty text leaves every option unchanged. Missing keys fall back to the
            ' defaults given here, e.g. a string without UseMemoryCache selects the memory cache,
            ' and MultipleMatchPolicy is read as an integer and cast to the enum, 0 when absent.
            If Not String.IsNullOrEmpty(value) Then
                Me.CacheDatabaseFileName = PropertyPersister.GetValueFromConnectionString(value, "CacheDatabaseFileName", String.Empty)
                Me.MultipleMatchPolicy = CType(PropertyPersister.GetValueFromConnectionString(Of Integer)(value, "MultipleMatchPolicy", 0), Enums.LookupCacheMultipleMatchPolicy)
                Me.CaseSensitiveComparison = PropertyPersister.GetValueFromConnectionString(Of Boolean)(value, "CaseSensitiveComparison", False)
                Me.UseMemoryCache = PropertyPersister.GetValueFromConnectionString(Of Boolean)(value, "UseMemoryCache", True)
                Me.UseCustomCachePath = PropertyPersister.GetValueFromConnectionString(Of Boolean)(value, "UseCustomCachePath", False)
            End If

        End Sub

        ''' <summary>
        ''' Lazily creates and opens the SQLite connection and returns it on every later call. The
        ''' database name follows the cache flags: the memory cache gets the memory name; otherwise
        ''' an existing name survives only when UseCustomCachePath is True and the name is set, and
        ''' every other case gets a new GUID-named .s3db file under the local application data
        ''' folder. Changing the flags after the first call does not affect the open connection.
        ''' </summary>
        Public Function GetConnection() As DbConnection
            If (_mConn IsNot Nothing) Then
                ' An existing connection may lack a data layer, for example after DataLayer was
                ' set to Nothing, so one is recreated around the same connection.
                If (_mDataLayer Is Nothing) Then
                    _mDataLayer = New SqlLiteDataLayer(_mConn)
                End If
                Return _mConn
            Else


                Dim baseFolder As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\"

                If Me._mUseMemoryCache = True Then
                    Me._mCacheDatabaseFileName = ":MEMORY:"
                Else
                    ' Net effect of these two checks: only UseCustomCachePath True with a
                    ' non-empty name keeps the name, e.g. a saved name with UseCustomCachePath
                    ' False is replaced by a new GUID path.
                    If (Me._mUseCustomCachePath AndAlso String.IsNullOrEmpty(Me._mCacheDatabaseFileName)) Or Me._mUseCustomCachePath = False Then
                        Me._mCacheDatabaseFileName = baseFolder & Guid.NewGuid().ToString() & ".s3db"
                    End If

                    If Me._mUseCustomCachePath = False Then
                        Me._mCacheDatabaseFileName = baseFolder & Guid.NewGuid().ToString() & ".s3db"
                    End If

                End If

                ' Last guard so the data source is never empty, whichever branch ran.
                If String.IsNullOrEmpty(Me._mCacheDatabaseFileName) Then
                    Me._mCacheDatabaseFileName = baseFolder & Guid.NewGuid().ToString() & ".s3db"
                End If

                ' Version=3 and New=True are SQLite connection options, and Synchronous=OFF stops
                ' SQLite from waiting for disk writes to be flushed, trading durability of the
                ' cache file for speed.
                Dim connectionString As String = "data source=" & Me._mCacheDatabaseFileName & ";Synchronous=OFF;Version=3;New=True;"
                WriteDebugInformation(String.Format("Connection string: {0}", connectionString))
                _mConn = New System.Data.SQLite.SQLiteConnection(connectionString)

                _mConn.Open()
                ' The data layer is bound to the newly opened connection.
                _mDataLayer = New SqlLiteDataLayer(_mConn)
                Return _mConn
            End If
        End Function


        ''' <summary>
        ''' Messages go out only when DebugMode is on and metadata has been supplied; otherwise
        ''' calls do nothing.
        ''' </summary>
        Private Sub WriteDebugInformation(ByVal text As String)
            If Me.DebugMode = True And Me.ComponentMetadata IsNot Nothing Then
                Me.ComponentMetadata.FireInformation(
                    0, "Advanced Lookup Cache Connection Manager", text, "", 0, False)
            End If
        End Sub

        ''' <summary>
        ''' Case-insensitive linear scan that returns the first column with that name, or Nothing
        ''' when none matches.
        ''' </summary>
        Public Function FindColumnByName(ByVal columnName As String) As AdvancedLookupColumn
            For Each column In Columns
                If String.Compare(column.Name, columnName, True) = 0 Then
                    Return column
                End If
            Next

            Return Nothing
        End Function

        Public Sub InitializeSearch(ByVal mappings As List(Of ZENMEFEN.TaskFactory.DimensionMerge.DtsMappingSurfaceControlWrapper.Mapping))
            WriteDebugInformation("InitializeSearch Called")
            SyncLock _mSyncLockObject

                Me.InitializeSearchSqlite(mappings)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Adds SQL wildcards to a bound value for the detected LIKE form, e.g. abc becomes %abc%
        ''' for Contains, abc% for BeginsWith and %abc for EndsWith; None returns the value
        ''' unchanged.
        ''' </summary>
        Private Function WrapLikeStatementValue(ByVal statementType As LikeStatementType, ByVal value As String) As String
            Select Case statementType
                Case LikeStatementType.None
                    Return value

                Case LikeStatementType.BeginsWith
                    Return value & "%"

                Case LikeStatementType.EndsWith
                    Return "%" & value

                Case LikeStatementType.Contains
                    Return "%" & value & "%"
            End Select

            Return value
        End Function

        Private Function GetLikeStatementType(ByVal statement As String) As LikeStatementType

            If statement.ToUpper.Contains(" LIKE ") = False Then
                Return LikeStatementType.None
            End If

            Dim containsPattern As New System.Text.RegularExpressions.Regex("(%@[a-zA-Z0-9-_]+%)")

            If containsPattern.IsMatch(statement) Then
                Return LikeStatementType.Contains
            End If

            Dim beginsWithPattern As New System.Text.RegularExpressions.Regex("(@[a-zA-Z0-9-_]+%)")

            If beginsWithPattern.IsMatch(statement) Then
                Return LikeStatementType.BeginsWith
            End If

            Dim endsWithPattern As New System.Text.RegularExpressions.Regex("(%@[a-zA-Z0-9-_]+)")

            If endsWithPattern.IsMatch(statement) Then
                Return LikeStatementType.EndsWith
            End If

            Return LikeStatementType.None
        End Function

        Private Function GetParametersFromFilterCriteria() As List(Of String)
            Dim pattern As New System.Text.RegularExpressions.Regex("(@[a-zA-Z0-9-_]+)")

            Dim matchCollection As System.Text.RegularExpressions.MatchCollection = pattern.Matches(_mFilterCriteria)

            Dim parameters As New List(Of String)

            For Each match As System.Text.RegularExpressions.Match In matchCollection
                If Not parameters.Contains(match.Groups(1).Value) Then
                    parameters.Add(match.Groups(1).Value)
                End If
            Next

            Return parameters

        End Function


        Private Sub InitializeSearchSqlite(
            ByVal mappings As List(Of ZENMEFEN.TaskFactory.DimensionMerge.DtsMappingSurfaceControlWrapper.Mapping))

            WriteDebugInformation("InitializeSearchSqlite Called")

            ' This also returns early when the disconnected initializer already built the query,
            ' leaving its untyped parameters on the command.
            If String.IsNullOrEmpty(_mSearchQuery) = False Then
                Return
            End If

            Dim query = New Text.StringBuilder(100)
            Dim columnList = New Text.StringBuilder(100)
            ' Only UseAsOutput columns are selected, bracketed so names with spaces work; with
            ' none selected, * is used, which also returns the hidden key that the readers then
            ' skip.
            For Each column In _mColumns
                If column.UseAsOutput Then
                    If columnList.Length > 0 Then
                        columnList.Append(",")
                    End If
                    columnList.Append(String.Format("[{0}]", column.Name))
                End If
            Next

            If columnList.Length = 0 Then
                columnList.Append("*")
            End If

            Dim selectList As String = String.Format(Me._mBaseSearchQuery, columnList.ToString())

            _mCommand = New System.Data.SQLite.SQLiteCommand()
            _mCommand.Connection = Me.GetConnection()

            Dim parameterNames As List(Of String) = Me.GetParametersFromFilterCriteria()

            For Each parameterName In parameterNames

                Dim sqlParameter = New System.Data.SQLite.SQLiteParameter()

                sqlParameter.ParameterName = parameterName

                ' A mapping whose SecondColumnName equals the parameter name without the @ must
                ' exist; its data type decides the parameter type.
                Dim m = (From mapping In mappings
                         Where mapping.SecondColumnName = parameterName.Replace("@", "")).FirstOrDefault()

                Dim dtsType = m.SecondColumnInformation.DataType

                Dim parameterDbType As DbType = DbType.String

                Dim unicode As Boolean = False

                ' Translates the pipeline buffer type through the SharedMethods chain into a
                ' DbType, with the unicode flag passed as False.
                parameterDbType = SharedMethods.GetDbType(
                    SharedMethods.BufferTypeToDataRecordType(
                        SharedMethods.ConvertBufferDataTypeToFitManaged(dtsType, unicode)))


                ' GUID and all date and time types are bound as String; ConvertDataToType parses
                ' such columns back from their text on the way out.
                If parameterDbType = DbType.Guid Or parameterDbType = DbType.Date Or parameterDbType = DbType.DateTime Or parameterDbType = DbType.DateTime2 Or parameterDbType = DbType.DateTimeOffset Then
                    parameterDbType = DbType.String
                End If

                sqlParameter.DbType = parameterDbType

                _mCommand.Parameters.Add(sqlParameter)

            Next

            ' Order matters: the between(...) rewriting runs before quote removal and pound-date
            ' rewriting, since its patterns expect the quotes and # delimiters still in place.
            FixBetweenStatementInFilterCriteria()

            ReplaceSingleQuotesInFilterCriteria()

            FixDatesWithPoundSymbols()

            ' LIKE detection runs after the rewrites but before wildcard cleanup, while the %
            ' markers around parameters are still visible.
            _mLikeStatementType = GetLikeStatementType(_mFilterCriteria)

            If _mLikeStatementType <> LikeStatementType.None Then
                ' Removes every ' and % from the whole criteria, e.g. Name LIKE '%@Name%' becomes
                ' Name LIKE @Name; the wildcards come back on the bound value at search time.
                _mFilterCriteria = CleanLikeStatement(_mFilterCriteria)
            End If

            query.Append(_mFilterCriteria)

            _mCommand.Prepare()

            Try

                ' Probe query that returns no rows; it only checks that table1 exists, and a no
                ' such table error is turned into a message about filling the lookup metadata
                ' first.
                _mCommand.CommandText = String.Format(Me._mBaseSearchQuery, "*") & " 1=0 "
                _mCommand.ExecuteNonQuery()

            Catch ex As Exception
                If ex.Message.Contains("no such table") Then
                    Throw New Exception("The metadata for the lookup has not been initialized. Fill the lookup metadata using an 'Advanced Lookup Cache Transform' component. ")
                Else
                    Throw
                End If
            End Try

            ' Final shape: select [cols] from table1 where <criteria> order by ThePrimaryKey__
            ' asc.
            _mSearchQuery = selectList & query.ToString() & _orderByStatement

            WriteDebugInformation("Search Query: " & _mSearchQuery)

        End Sub

        ''' <summary>
        ''' Given a lookup string criteria, this will clean up the % and '
        ''' </summary>
        ''' <param name="statement">SQL select statement</param>
        ''' <returns>The cleaned up statement.</returns>
        Private Function CleanLikeStatement(ByVal statement As String) As String
            Return statement.Replace("'", "").Replace("%", "")
        End Function


        ''' <summary>
        ''' Disconnected counterpart: same select list and criteria rewriting, but parameters are
        ''' created without types because no mappings are available, and _mSearchQuery is always
        ''' rebuilt rather than guarded. Sets the disconnected flag once the probe succeeds.
        ''' </summary>
        Private Sub InitializeDisconnectedSQLiteSearch()
            WriteDebugInformation("InitializeDisconnectedSQLiteSearch called")

            Dim query As New Text.StringBuilder(100)
            Dim columnList As New Text.StringBuilder(100)

            For Each column In _mColumns
                If column.UseAsOutput Then

                    If columnList.Length > 0 Then
                        columnList.Append(",")
                    End If

                    columnList.Append(String.Format("[{0}]", column.Name))
                End If
            Next

            If columnList.Length = 0 Then
                columnList.Append("*")
            End If

            FixBetweenStatementInFilterCriteria()

            ReplaceSingleQuotesInFilterCriteria()

            FixDatesWithPoundSymbols()

            ' The select list is fixed before the LIKE cleanup, and the cleaned criteria are
            ' appended afterwards.
            _mSearchQuery = String.Format(Me._mBaseSearchQuery, columnList.ToString())

            _mLikeStatementType = GetLikeStatementType(_mFilterCriteria)

            If _mLikeStatementType <> LikeStatementType.None Then
                _mFilterCriteria = CleanLikeStatement(_mFilterCriteria)
            End If

            query.Append(_mFilterCriteria)

            _mCommand = New System.Data.SQLite.SQLiteCommand()

            ' Names come from the already rewritten criteria; removing ' and % leaves the @ tokens
            ' intact, so these match the names in the final query.
            For Each parameter In GetParametersFromFilterCriteria()
                Dim p = New System.Data.SQLite.SQLiteParameter()
                p.ParameterName = parameter

                _mCommand.Parameters.Add(p)

            Next

            _mSearchQuery &= query.ToString() & _orderByStatement


            WriteDebugInformation("Search Query: " & _mSearchQuery)

            ' If no earlier call opened the connection, GetConnection chooses the cache file here,
            ' on the first disconnected search.
            _mCommand.Connection = Me.GetConnection()


            _mCommand.Prepare()

            Try

                ' Same existence probe as the connected path, with the order clause appended.
                _mCommand.CommandText = String.Format(Me._mBaseSearchQuery, "*") & " 1=0 " & _orderByStatement
                _mCommand.ExecuteNonQuery()

            Catch ex As Exception

                If ex.Message.Contains("no such table") Then
                    Throw New Exception("The metadata for the disconnected lookup has not been initialized. Fill the lookup metadata using an 'Advanced Lookup Cache Transform' component. ")
                Else
                    Throw
                End If

            End Try

            _mIsDisconnectedSearchInitialized = True

        End Sub

        Private Sub ReplaceSingleQuotesInFilterCriteria()
            Dim singleQuotesParameter As New System.Text.RegularExpressions.Regex("'(@[a-zA-Z0-9-_\s]+)'", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            Dim matchCollection As System.Text.RegularExpressions.MatchCollection = singleQuotesParameter.Matches(_mFilterCriteria)

            For Each match As System.Text.RegularExpressions.Match In matchCollection

                Dim textWithSingleQuotes As String = match.Groups(0).Value.ToString()
                Dim textWithoutSingleQuotes As String = match.Groups(1).Value.ToString()

                _mFilterCriteria = _mFilterCriteria.Replace(textWithSingleQuotes, textWithoutSingleQuotes)
            Next

        End Sub

        ''' <summary>
        ''' Formats the replacement from the first match's two chosen groups, or returns an empty
        ''' string when the pattern does not occur; the caller uses it only to test for a match.
        ''' </summary>
        Private Function GetBetweenStatementWithFix(ByVal criteria As String, ByVal regEx As Text.RegularExpressions.Regex, ByVal firstIndex As Integer, ByVal secondIndex As Integer, ByVal replacement As String) As String
            Dim betweenPattern As System.Text.RegularExpressions.Match = regEx.Match(criteria)

            If betweenPattern IsNot Nothing AndAlso betweenPattern.Success Then

                Dim firstParameter As String = betweenPattern.Groups(firstIndex).Value
                Dim secondParameter As String = betweenPattern.Groups(secondIndex).Value

                Return String.Format(replacement, firstParameter, secondParameter)

            Else
                Return String.Empty
            End If
        End Function

        Private Sub FixDatesWithPoundSymbols()
            ' Rewrites #yyyy-mm-dd# or #yyyy-mm-dd hh:mm:ss# as the same text in single quotes.
            ' Every match is replaced.
            Dim datesWithPoundSymbolsPattern As New System.Text.RegularExpressions.Regex("#(\d{4}\-\d{2}\-\d{2}(\s\d{2}:\d{2}:\d{2})?)#", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

            ' Runs after the between rewriting, whose date pattern also accepts an am/pm suffix
            ' that this pattern does not.
            Dim match As System.Text.RegularExpressions.Match = datesWithPoundSymbolsPattern.Match(_mFilterCriteria)

            If match IsNot Nothing AndAlso match.Success Then

                _mFilterCriteria = datesWithPoundSymbolsPattern.Replace(_mFilterCriteria, "'$1'")
            End If
        End Sub

        Private Sub FixBetweenStatementInFilterCriteria()
            '' 0 index denotes the between pattern to look for, the index denotes what to replace the between pattern with.

            Dim betweenPatterns As String() = {"between\('(@[a-zA-Z0-9-_\s]+)'\s?,\s?'(@[a-zA-Z0-9-_\s]+)'\)", _
                                               "between\(#(\d{4}-\d{2}-\d{2}(\s\d{2}:\d{2}:\d{2}\s?(am|pm)?)?)#\s?,\s?#(\d{4}-\d{2}-\d{2}(\s\d{2}:\d{2}:\d{2}\s?(am|pm)?)?)#\)", _
                                               "between\(([0-9.]+)\s?,\s?([0-9.]+)\)"}

            ' Dates get single quotes so they become SQL string literals, e.g.
            ' between(#yyyy-mm-dd#,#yyyy-mm-dd#) becomes between 'yyyy-mm-dd' and 'yyyy-mm-dd'.
            Dim replacements As String() = {"between {0} and {1}", _
                                            "between '{0}' and '{1}'", _
                                           "between {0} and {1}"}

            ' Group pairs per pattern: the date pattern nests the time and am/pm groups inside
            ' each date, so the second full date is group 4, not group 2.
            Dim indexesToMatches = New Integer(,) {{1, 2}, {1, 4}, {1, 2}}

            For index = 0 To betweenPatterns.Length - 1

                Dim betweenPattern = betweenPatterns(index)

                Dim betweenRegExPattern As New System.Text.RegularExpressions.Regex(betweenPattern, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                ' rep is built from the first match only and shows that the pattern occurs. Each
                ' match is then rewritten with its own values.
                Dim rep As String = GetBetweenStatementWithFix(_mFilterCriteria, betweenRegExPattern, indexesToMatches(index, 0), indexesToMatches(index, 1), replacements(index))

                If String.IsNullOrEmpty(rep) = False Then
                    _mFilterCriteria = betweenRegExPattern.Replace(_mFilterCriteria, Function(m) String.Format(replacements(index), m.Groups(indexesToMatches(index, 0)).Value, m.Groups(indexesToMatches(index, 1)).Value))
                End If

            Next

        End Sub


        ''' <summary>
        ''' Lazy setup entry used by ExecuteSearchByColumn.
        ''' </summary>
        Private Sub InitializeDisconnectedSearch()
            '' Initialize the command so that the search is faster.

            WriteDebugInformation("InitializeDisconnectedSearch called")

            InitializeDisconnectedSQLiteSearch()

            _mIsDisconnectedSearchInitialized = True
        End Sub


        ''' <summary>
        ''' Serializes connected searches on the shared command; InitializeSearch must have run
        ''' first so that the command and query exist.
        ''' </summary>
        Public Function ExecuteConnectedSearch(ByVal ParamArray inputParameterObjects() As InputParameterSearch) As List(Of KeyValuePair(Of String, Object))
            SyncLock _mSyncLockObject
                Return Me.ExecuteSQLiteSearch(inputParameterObjects)
            End SyncLock
        End Function

        Private Function ExecuteSQLiteSearch(ByVal ParamArray inputParameterObjects() As InputParameterSearch) As List(Of KeyValuePair(Of String, Object))

            Dim selectStatement As String = Me._mSearchQuery

            For Each inputParameterObject In inputParameterObjects

                ' Null or empty input is bound as DBNull rather than an empty string.
                If String.IsNullOrEmpty(inputParameterObject.Value) Then
                    _mCommand.Parameters("@" & inputParameterObject.ParameterName).Value = DBNull.Value
                Else
                    ' With a LIKE filter every non-empty value gets the same wildcard form, e.g.
                    ' Contains binds abc as %abc%.
                    If (_mLikeStatementType <> LikeStatementType.None) Then
                        _mCommand.Parameters("@" & inputParameterObject.ParameterName).Value = WrapLikeStatementValue(_mLikeStatementType, inputParameterObject.Value)
                    Else
                        _mCommand.Parameters("@" & inputParameterObject.ParameterName).Value = inputParameterObject.Value
                    End If
                End If
            Next


            Dim reader As System.Data.SQLite.SQLiteDataReader = Nothing

            Try

                _mCommand.CommandText = _mSearchQuery

                reader = CType(_mCommand.ExecuteReader(), System.Data.SQLite.SQLiteDataReader)

                ' The counter starts at 1 and rises after each row, so it is still 1 only when no
                ' row was read. From the second row on the policy decides: stop (first value),
                ' throw (report error) or clear and keep collecting (last value); any other policy
                ' value appends every row's fields.
                Dim currentMatchCount As Integer = 1

                Dim returnValues As New List(Of KeyValuePair(Of String, Object))()

                While reader.Read()

                    If (currentMatchCount > 1 AndAlso _mMultipleMatchPolicy = Enums.LookupCacheMultipleMatchPolicy.Use_First_Value) Then
                        Exit While
                    ElseIf (currentMatchCount > 1 AndAlso _mMultipleMatchPolicy = Enums.LookupCacheMultipleMatchPolicy.Report_Error) Then
                        Throw New Exception("Multiple lookup values detected with the Multiple Match policy set to Report_Error")
                    ElseIf (currentMatchCount > 1 AndAlso _mMultipleMatchPolicy = Enums.LookupCacheMultipleMatchPolicy.Use_Last_Value) Then
                        returnValues.Clear()
                    End If

                    For i = 0 To reader.FieldCount - 1

                        Dim fieldName = reader.GetName(i)

                        ' The hidden key column is skipped; every other field name must be a key
                        ' of _mColumnsToIndexes.
                        If fieldName <> PrimaryKeyName Then

                            ' Offset timestamps are read as text and parsed by ConvertDataToType;
                            ' other values pass through as read.
                            If _mColumns(_mColumnsToIndexes(fieldName)).DataType = Enums.DataTypeEnum.DT_DBTIMESTAMPOFFSET Then
                                returnValues.Add(New KeyValuePair(Of String, Object)(fieldName, ConvertDataToType(fieldName, reader.GetString(i))))
                            Else
                                returnValues.Add(New KeyValuePair(Of String, Object)(fieldName, ConvertDataToType(fieldName, reader(i))))

                            End If
                        End If
                    Next

                    currentMatchCount += 1
                End While

                If currentMatchCount = 1 Then
                    Return Nothing    '' No record found. Return nothing and allow the caller to handle it.
                Else
                    Return returnValues
                End If
            Catch ex As Exception


                ' Catches the Report_Error message thrown above and rethrows it with the search
                ' inputs listed, e.g. Id = 5,Code = A.
                If ex.Message.Contains("Multiple lookup") Then
                    Dim message As String = String.Empty

                    For Each parameter In inputParameterObjects
                        If (message.Length > 0) Then
                            message &= ","
                        End If

                        message &= String.Format("{0} = {1}", parameter.ParameterName, parameter.Value)

                    Next

                    Throw New Exception("Multiple lookup records were found for the following parameter values:" & message & ". Multiple Match Policy set to Report Error")
                Else

                    ' Both messages include the connection string and the query; DebugMode adds
                    ' the full exception text with stack trace instead of the message alone.
                    If Me.DebugMode = True Then
                        Throw New Exception(
                            String.Format(
                                "Error occurred while searching the SQLite database: FileName: {0}, Current Search Query: {1}, Error: {2}",
                                Me._mConn.ConnectionString, selectStatement, ex.ToString()))

                    Else
                        Throw New Exception(
                            String.Format(
                                "Error occurred while searching the SQLite database: FileName: {0}, Current Search Query: {1}, Error: {2}",
                                Me._mConn.ConnectionString, selectStatement, ex.Message))
                    End If

                End If


            Finally
                ' Closes the reader on every exit path, including the errors thrown above.
                If (reader IsNot Nothing AndAlso reader.IsClosed = False) Then
                    reader.Close()
                End If
            End Try

        End Function

        ''' <summary>
        ''' Maps stored values back by the column's DataType: DBNull passes through, DT_GUID text
        ''' becomes a Guid, DT_DBTIMESTAMPOFFSET text is parsed to DateTimeOffset, and DT_DBTIME is
        ''' parsed as a DateTime and rebuilt as a TimeSpan; other types are returned unchanged.
        ''' </summary>
        Private Function ConvertDataToType(ByVal columnName As String, ByVal data As Object) As Object
            If data Is System.DBNull.Value Then
                Return DBNull.Value
            End If

            Select Case (_mColumns(_mColumnsToIndexes(columnName)).DataType)
                Case Enums.DataTypeEnum.DT_GUID
                    Return New Guid(data.ToString())

                Case Enums.DataTypeEnum.DT_DBTIMESTAMPOFFSET
                    Return DateTimeOffset.Parse(data.ToString())

                ' Only the time of day survives, e.g. a stored 10:05:07 is formatted as 10:5:7.0
                ' and parses to the TimeSpan 10:05:07.
                Case Enums.DataTypeEnum.DT_DBTIME
                    Dim dt As DateTime = DateTime.Parse(data.ToString())
                    Return TimeSpan.Parse(String.Format("{0}:{1}:{2}.{3}", dt.Hour, dt.Minute, dt.Second, dt.Millisecond))
            End Select
            Return data
        End Function

        ''' <summary>
        ''' Same row handling as the parameter-array overload, but every non-NULL value is turned into a
        ''' string before conversion. This overload takes the lock itself.
        ''' </summary>
        Private Function ExecuteSQLiteSearch(ByVal sqlCommand As String) As List(Of KeyValuePair(Of String, Object))

            Dim selectStatement As String = sqlCommand

            ' The lock is re-entrant, so this works when ExecuteSearchByColumn already holds it.
            SyncLock _mSyncLockObject

                ' The caller passes _mSearchQuery, and the parameter values must already be bound
                ' on _mCommand.
                _mCommand.CommandText = selectStatement

                Dim sqlReader As System.Data.SQLite.SQLiteDataReader = CType(_mCommand.ExecuteReader(), System.Data.SQLite.SQLiteDataReader)

                Try
                    Dim currentMatchCount As Integer = 1


                    Dim returnValues As New List(Of KeyValuePair(Of String, Object))()

                    While sqlReader.Read()

                        If (currentMatchCount > 1 AndAlso _mMultipleMatchPolicy = Enums.LookupCacheMultipleMatchPolicy.Use_First_Value) Then
                            Exit While
                        ElseIf (currentMatchCount > 1 AndAlso _mMultipleMatchPolicy = Enums.LookupCacheMultipleMatchPolicy.Report_Error) Then
                            Throw New Exception("Multiple lookup values detected with the Multiple Match policy set to Report_Error")
                        ElseIf (currentMatchCount > 1 AndAlso _mMultipleMatchPolicy = Enums.LookupCacheMultipleMatchPolicy.Use_Last_Value) Then
                            returnValues.Clear()
                        End If

                        For i = 0 To sqlReader.FieldCount - 1

                            Dim fieldName = sqlReader.GetName(i)

                            If fieldName <> PrimaryKeyName Then
                                ' Values are turned into text first, so types that
                                ' ConvertDataToType does not handle come back as strings, e.g. an
                                ' integer 42 returns as the text 42.
                                returnValues.Add(New KeyValuePair(Of String, Object)(fieldName, ConvertDataToType(fieldName, If(sqlReader.IsDBNull(i), CObj(DBNull.Value), sqlReader(i).ToString()))))
                            End If
                        Next

                        currentMatchCount += 1
                    End While

                    sqlReader.Close()

                    If currentMatchCount = 1 Then Return Nothing    '' No record found. Return nothing and allow the caller to handle it.


                    Return returnValues

                Catch
                    Throw
                Finally
                    If (sqlReader IsNot Nothing AndAlso sqlReader.IsClosed = False) Then
                        sqlReader.Close()
                    End If
                End Try

                Return Nothing
            End SyncLock

        End Function

        ''' <summary>
        ''' Retrieves the first value in the ColumnName oftype string from the SearchLookupDataTable using columnName as the column name and value to look 
        ''' up the row.
        ''' </summary>
        ''' <param name="inputParameterValues">The value to look up in the SearchLookupDataTable.</param>
        Public Function ExecuteSearch(ByVal ParamArray inputParameterValues() As Object) As Object
            ' Passing Nothing as the column name makes ExecuteSearchByColumn return the first
            ' output column of the matching row.
            Return ExecuteSearchByColumn(Nothing, inputParameterValues)
        End Function


        ''' <summary>
        ''' Runs a disconnected lookup under the lock, setting up the search on first use. Values
        ''' are bound by position to InputParameters only when the counts are equal; otherwise the
        ''' command keeps the values of the previous call. A Nothing value returns Nothing without
        ''' searching, and a Guid is bound as its string form.
        ''' </summary>
        Public Function ExecuteSearchByColumn(ByVal columnName As String, ByVal ParamArray inputParameterValues() As Object) As Object

            SyncLock _mSyncLockObject

                If _mIsDisconnectedSearchInitialized = False Then
                    Me.InitializeDisconnectedSearch()
                End If

            Dim searchQuery As String = _mSearchQuery


            If inputParameterValues.Length = Me._mInputParameters.Count Then

                Dim index = 0

                For Each inputParameter In _mInputParameters

                    If inputParameterValues(index) Is Nothing Then
                        Return Nothing
                    End If

                    If TypeOf inputParameterValues(index) Is Guid Then
                        _mCommand.Parameters("@" & inputParameter.ParameterName).Value = inputParameterValues(index).ToString()
                    Else
                        _mCommand.Parameters("@" & inputParameter.ParameterName).Value = inputParameterValues(index)
                    End If

                    index += 1
                Next

            End If

            Dim values = Me.ExecuteDisconnectedSearch(searchQuery)

            ' With no column name the first pair, meaning the first selected output column, is
            ' returned; a named column is matched case-insensitively and an unknown name throws,
            ' while no matching row gives Nothing.
            If values IsNot Nothing AndAlso values.Count > 0 Then
                If String.IsNullOrEmpty(columnName) Then
                    Return values(0).Value
                Else
                    For Each value In values
                        If String.Compare(value.Key, columnName, True) = 0 Then
                            Return value.Value
                        End If
                    Next

                    Throw New Exception(String.Format("Column '{0}' was not found in the output columns of the connection manager", columnName))
                End If
            End If

            End SyncLock

            Return Nothing
        End Function

        Private Function ExecuteDisconnectedSearch(ByVal sqlCommand As String) As List(Of KeyValuePair(Of String, Object))

            Return Me.ExecuteSQLiteSearch(sqlCommand)

        End Function

        ''' <summary>
        ''' Adds no checks of its own; validation is left to the base class.
        ''' </summary>
        Public Overrides Function Validate(ByVal infoEvents As IDTSInfoEvents) As DTSExecResult
            Return MyBase.Validate(infoEvents)
        End Function

        ''' <summary>
        ''' Read from the connection string with default True; decides in GetConnection between the
        ''' in-memory database and a cache file, and whether ReleaseConnection deletes a file.
        ''' </summary>
        <TaskProperty()> _
        Public Property UseMemoryCache() As Boolean
            Get
                Return Me._mUseMemoryCache
            End Get
            Set(ByVal value As Boolean)
                Me._mUseMemoryCache = value
            End Set
        End Property

        ''' <summary>
        ''' Read from the connection string as an integer with default 0, and consulted when a
        ''' search reaches its second matching row.
        ''' </summary>
        <TaskProperty()> _
        Public Property MultipleMatchPolicy() As Enums.LookupCacheMultipleMatchPolicy
            Get
                Return Me._mMultipleMatchPolicy
            End Get
            Set(ByVal value As Enums.LookupCacheMultipleMatchPolicy)
                Me._mMultipleMatchPolicy = value
            End Set
        End Property

        ''' <summary>
        ''' Honoured by GetConnection only when the memory cache is off and UseCustomCachePath is
        ''' True; otherwise it is replaced when the connection opens.
        ''' </summary>
        <TaskProperty()> _
        Public Property CacheDatabaseFileName() As String
            Get
                Return Me._mCacheDatabaseFileName
            End Get
            Set(ByVal value As String)
                Me._mCacheDatabaseFileName = value
            End Set
        End Property

        ''' <summary>
        ''' Which side of a LIKE parameter gets the % wildcard: Contains both sides, BeginsWith
        ''' after the value, EndsWith before it.
        ''' </summary>
        Private Enum LikeStatementType
            None = 0
            Contains = 1
            BeginsWith = 2
            EndsWith = 3
        End Enum

    End Class
End Namespace
