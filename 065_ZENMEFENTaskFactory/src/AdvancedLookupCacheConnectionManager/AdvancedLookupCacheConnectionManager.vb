' Keeps an Integration Services lookup cache in a SQLite database, held in memory or in a file,
' and answers keyed lookups against it. Settings are saved both as XML attributes and in a
' connection string, and GetConnection opens the SQLite database the first time it is asked for.
' Before any search runs, an initialize step turns the stored filter criteria into a parameterized
' WHERE clause over table1 and prepares one shared command. That step rewrites between(...),
' #date# and LIKE wildcard forms along the way. Each search binds values to that command under one
' instance lock, applies the multiple-match policy and converts column values back to their
' declared data types.
Imports System.Data.Common
Imports System.Data.SQLite
Imports System.Text.RegularExpressions
Imports System.Xml
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.IO

Namespace AdvancedLookupCacheConnectionManager
''' <summary>
''' Registers the class with the runtime as the "AdvancedLookupCache" connection type and names the
''' designer UI type that edits it.
''' </summary>
<DtsConnection(ConnectionContact:="Example Vendor, Inc; Task Factory (c) 2009 - 2016 Example Vendor, Inc; http://www.vendor.example;support@vendor.example", ConnectionType:="AdvancedLookupCache", DisplayName:="TF Advanced Lookup Cache Connection Manager", LocalizationType:=GetType(AdvancedLookupCacheConnectionManager), Description:="Connection manager for Task Factory Advanced Lookup Cache", UITypeName:="GarbeNix.TaskFactory.ConnectionManagers.UI.AdvancedLookupCache.AdvancedLookupCacheConnectionUI, GarbeNix.TaskFactory.ConnectionManagers140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39")>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
Public Class AdvancedLookupCacheConnectionManager
    Inherits ConnectionManagerBase
    Implements IDTSComponentPersist

#Region "Local Variables"
    'File
    Private _connection As DbConnection
    ''' <summary>
    ''' Set only by the disconnected initialization path; ExecuteSearchByColumn checks it to decide
    ''' whether to build the query first.
    ''' </summary>
    Private _initialized As Boolean = False

    ''' <summary>
    ''' Created together with the SQLite connection in GetConnection, or lazily there when a
    ''' connection already exists.
    ''' </summary>
    Private _advancedLookupConnectDataLayer As IAdvancedLookupConnectDataLayer

    ''' <summary>
    ''' Serializes initialization and searching, because all callers share one command object whose
    ''' parameters are rebound on every search.
    ''' </summary>
    Private ReadOnly _instanceLockHash As New Object()

    ''' <summary>
    ''' Stays empty until an initialize method builds it; InitializeSearchSqlite uses the empty
    ''' value as its "not built yet" test.
    ''' </summary>
    Private SearchQueryString As String = ""
    ''' <summary>
    ''' The cache is always queried from a table named table1; {0} receives the bracketed output
    ''' column list or "*".
    ''' </summary>
    Private ReadOnly SearchQuerySelectClause As String = "select {0} from table1 where "
    ''' <summary>
    ''' The constant can be used here regardless of declaration order. Ordering by the key column
    ''' makes "first" and "last" in the multiple-match policy follow ascending key order.
    ''' </summary>
    Private ReadOnly SearchQueryOrderByClause As String = String.Format(" order by {0} asc", _primaryKeyColumnName)
    ''' <summary>
    ''' One command is reused for every search; only its parameter values and CommandText change
    ''' between calls.
    ''' </summary>
    Private _lookupCacheDbCommand As DbCommand

    ''' <summary>
    ''' Key column of the cache table; the search methods drop it from every result row.
    ''' </summary>
    Private Const _primaryKeyColumnName As String = "ThePrimaryKey__"
    ''' <summary>
    ''' Maps each column name to its position in _columns. GetTaskFactoryTypedValue uses it to find
    ''' a result field's declared data type, and the lookup is case-sensitive.
    ''' </summary>
    Private ReadOnly _inputParameterColumnIndexes As Dictionary(Of String, Integer)
    Private _cacheDataTable As DataTable

    ''' <summary>
    ''' True when the filter contains " LIKE "; only then are wildcard percent signs added to bound
    ''' values.
    ''' </summary>
    Private _hasLikeKeyword As Boolean = False

    Private _columns As New List(Of AdvancedLookupColumn)
    ''' <summary>
    ''' Rewritten in place during initialization: quotes, between(...) forms, #date# literals and
    ''' LIKE wildcards are turned into plain SQL.
    ''' </summary>
    Private _filterCriteria As String = String.Empty
    Private _filterObjectState As String
    Private _debugMode As Boolean
    Private _componentMetadata As IDTSComponentMetaData100
    Private _InputParameters As New List(Of InputParameter)
    ''' <summary>
    ''' Keyed by parameter name without the "@"; holds only parameters that need wildcards.
    ''' </summary>
    Private _comparisonTypePerParameterName As New Dictionary(Of String, MatchTypeEnum)

    ''' <summary>
    ''' Equals means the value is bound as given; the other members say where
    ''' ApplyPercentageSignsToValue adds "%".
    ''' </summary>
    Private Enum MatchTypeEnum As Integer
        Equals = 0
        Contains = 1
        StartsWith = 2
        EndsWith = 3
    End Enum

#End Region

#Region "Constructor"
    Public Sub New()
        ' The index dictionary is created here and filled only by LoadFromXML.
        _cacheDataTable = New DataTable()
        _inputParameterColumnIndexes = New Dictionary(Of String, Integer)
    End Sub
#End Region

#Region "Methods"

    ''' <summary>
    ''' Each attribute is optional, and a missing one leaves the current value in place. The
    ''' attribute names match those written by SaveToXML, so a save followed by a load round-trips
    ''' these settings.
    ''' </summary>
    Public Sub LoadFromXML(node As XmlElement, infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.LoadFromXML
        Dim cstringNode As XmlNode = node.Attributes.GetNamedItem("ConnectionString")

        If Not cstringNode Is Nothing Then
            ' Goes through the ConnectionString setter, which also reloads the cache options held
            ' in the string.
            ConnectionString = cstringNode.Value
        End If

        Dim colNode As XmlNode = node.Attributes.GetNamedItem("Columns")
        If Not colNode Is Nothing Then
            ' Entries are added to whatever the index dictionary already holds. Dictionary.Add
            ' throws ArgumentException if a column name is already present.
            _columns = SharedMethods.DeserializeListObject(Of AdvancedLookupColumn)(colNode.Value)
            For i As Integer = 0 To _columns.Count - 1
                Dim col = _columns(i)
                _inputParameterColumnIndexes.Add(col.Name, i)
            Next
        End If

        Dim inputNode As XmlNode = node.Attributes.GetNamedItem("InputParameters")
        If Not inputNode Is Nothing Then
            _InputParameters = SharedMethods.DeserializeListObject(Of InputParameter)(inputNode.Value)
        End If

        Dim filterNode As XmlNode = node.Attributes.GetNamedItem("FilterCriteria")
        If Not filterNode Is Nothing Then
            _FilterCriteria = filterNode.Value
        End If

        Dim filterStateNode As XmlNode = node.Attributes.GetNamedItem("FilterObjectState")
        If Not filterStateNode Is Nothing Then
            _filterObjectState = filterStateNode.Value
        End If

    End Sub

    ''' <summary>
    ''' Appends the new element directly to the document, so the document must not already have a
    ''' root element. XmlDocument allows only one.
    ''' </summary>
    Public Sub SaveToXML(doc As XmlDocument, infoEvents As IDTSInfoEvents) Implements IDTSComponentPersist.SaveToXML

        ' The element is named after the runtime type, so a subclass saves under its own name.
        Dim root As String = Me.[GetType]().Name
        Dim config As XmlElement = doc.CreateElement([String].Empty, root, [String].Empty)
        doc.AppendChild(config)

        'connectionstring
        Dim conAttribute As XmlAttribute = doc.CreateAttribute("ConnectionString")
        conAttribute.Value = Me.ConnectionString
        config.Attributes.Append(conAttribute)

        'COLUMNS
        Dim lookupColumnsAttribute As XmlAttribute = doc.CreateAttribute("Columns")
        lookupColumnsAttribute.Value = SharedMethods.SerializeListObject(_columns)
        config.Attributes.Append(lookupColumnsAttribute)

        'INPUT PARAMTERS
        Dim inputParamsAttribute As XmlAttribute = doc.CreateAttribute("InputParameters")
        inputParamsAttribute.Value = SharedMethods.SerializeListObject(_InputParameters)
        config.Attributes.Append(inputParamsAttribute)

        Dim filterCritSave As XmlAttribute = doc.CreateAttribute("FilterCriteria")
        filterCritSave.Value = _FilterCriteria
        config.Attributes.Append(filterCritSave)

        Dim filterObjectStateAttribute As XmlAttribute = doc.CreateAttribute("FilterObjectState")
        filterObjectStateAttribute.Value = _filterObjectState
        config.Attributes.Append(filterObjectStateAttribute)
    End Sub



    ''' <summary>
    ''' The transaction argument is ignored; every caller gets the single cached SQLite connection.
    ''' </summary>
    Public Overrides Function AcquireConnection(txn As Object) As Object
        Return GetConnection()
    End Function

    ''' <summary>
    ''' Only deletes the file-based cache, and only when the passed connection is Nothing. Any I/O
    ''' error is swallowed, and _connection itself is left as it is.
    ''' </summary>
    Public Overrides Sub ReleaseConnection(connection As Object)
        ' deleting the cache database file
        Try
            If connection Is Nothing Then
                If Not UseMemoryCache Then
                    ' In memory mode the name is ":MEMORY:" and this branch is skipped by the
                    ' check above.
                    If IO.File.Exists(_cacheDatabaseFilename) Then
                        IO.File.Delete(_cacheDatabaseFilename)
                    End If
                End If
            End If
        Catch ex As Exception
            ' error is deliberately ingored
        End Try
    End Sub

    <TaskProperty()>
    Public Property CaseSensitiveComparison() As Boolean = False

    <TaskProperty()>
    Public Property UseCustomQuery() As Boolean = False

    Public Overrides Property ConnectionString() As String
        Get
            ' The string is built from this object's properties, so it always reflects the current
            ' settings rather than the last value set.
            Return PropertyPersister.PersistObjectToConnectionString(Me)
        End Get
        Set(value As String)
            MyBase.ConnectionString = value
            ' The base class keeps the raw string, and the typed properties are then refreshed
            ' from it.
            LoadPropertiesFromConnectionString(value)
        End Set
    End Property

    <TaskProperty()>
    Public Property UseCustomCachePath() As Boolean = False

    Public Property Columns() As List(Of AdvancedLookupColumn)
        Get
            Return _columns
        End Get
        Set(value As List(Of AdvancedLookupColumn))
            _columns = value
        End Set
    End Property
    Public Property FilterCriteria() As String
        Get
            Return _FilterCriteria
        End Get
        Set(value As String)
            _FilterCriteria = value
        End Set
    End Property

    Public Property FilterObjectState() As String
        Get
            Return _filterObjectState
        End Get
        Set(value As String)
            _filterObjectState = value
        End Set
    End Property

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public Property CacheDataTable() As DataTable
        Get
            Return _cacheDataTable
        End Get
        Set(dt As DataTable)
            _cacheDataTable = dt
        End Set
    End Property

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public ReadOnly Property OutputColumns() As List(Of AdvancedLookupColumn)
        Get
            ' Always returns a new list; an empty _columns or a Nothing _columns gives an empty
            ' list rather than Nothing.
            Dim result As New List(Of AdvancedLookupColumn)()
            If Not _columns Is Nothing Then
                For Each column As AdvancedLookupColumn In _columns
                    If column.UseAsOutput Then
                        result.Add(column)
                    End If
                Next
            End If

            Return result
        End Get
    End Property

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public Property DebugMode() As Boolean
        Get
            Return _debugMode
        End Get
        Set(value As Boolean)
            _debugMode = value
        End Set
    End Property

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public Property DataLayer() As IAdvancedLookupConnectDataLayer
        Get
            Return _advancedLookupConnectDataLayer
        End Get
        Set(value As IAdvancedLookupConnectDataLayer)
            _advancedLookupConnectDataLayer = value
        End Set
    End Property

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public Property ComponentMetadata() As IDTSComponentMetaData100
        Get
            Return _componentMetadata
        End Get
        Set(value As IDTSComponentMetaData100)
            _componentMetadata = value
        End Set
    End Property

    Public Property InputParameters() As List(Of InputParameter)
        Get
            Return _InputParameters
        End Get
        Set(value As List(Of InputParameter))
            _InputParameters = value
        End Set
    End Property

    ''' <summary>
    ''' An empty or Nothing string changes nothing. When a key is missing, the property gets the
    ''' default written here, e.g. UseMemoryCache becomes True.
    ''' </summary>
    Private Sub LoadPropertiesFromConnectionString(ByVal cnstr As String)
        If Not String.IsNullOrEmpty(cnstr) Then
            Me.CacheDatabaseFileName = PropertyPersister.GetValueFromConnectionString(cnstr, "CacheDatabaseFileName", String.Empty)
            ' Stored as an integer in the string and cast back; a missing key gives policy value
            ' 0.
            Me.MultipleMatchPolicy = CType(PropertyPersister.GetValueFromConnectionString(Of Integer)(cnstr, "MultipleMatchPolicy", 0), Enums.LookupCacheMultipleMatchPolicy)
            Me.CaseSensitiveComparison = PropertyPersister.GetValueFromConnectionString(Of Boolean)(cnstr, "CaseSensitiveComparison", False)
            Me.UseMemoryCache = PropertyPersister.GetValueFromConnectionString(Of Boolean)(cnstr, "UseMemoryCache", True)
            Me.UseCustomCachePath = PropertyPersister.GetValueFromConnectionString(Of Boolean)(cnstr, "UseCustomCachePath", False)
        End If
    End Sub

    ''' <summary>
    ''' Returns the existing connection when there is one. Otherwise it picks a database name, opens
    ''' a new SQLite connection and creates the data layer over it, so later calls reuse the same
    ''' open connection.
    ''' </summary>
    Public Function GetConnection() As DbConnection
        If Not _connection Is Nothing Then
            If _advancedLookupConnectDataLayer Is Nothing Then
                _advancedLookupConnectDataLayer = New SqlLiteDataLayer(_connection)
            End If

            Return _connection
        End If

        ' Generated cache files go into the machine-wide Common Documents folder.
        Dim dir As String = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments) & "\"

        If UseMemoryCache Then
            _cacheDatabaseFilename = ":MEMORY:"
        Else

            ' Without a custom path, or with a custom path but no file name, a fresh GUID-named
            ' .s3db file is used. A custom path with a name keeps that name.
            If (UseCustomCachePath AndAlso String.IsNullOrEmpty(_cacheDatabaseFilename)) Or Not UseCustomCachePath Then
                _cacheDatabaseFilename = dir + Guid.NewGuid().ToString() + ".s3db"
            End If


            If Not UseCustomCachePath Then
                _cacheDatabaseFilename = dir + Guid.NewGuid().ToString() + ".s3db"
            End If
        End If

        If String.IsNullOrEmpty(_cacheDatabaseFilename) Then
            _cacheDatabaseFilename = dir + Guid.NewGuid().ToString() + ".s3db"
        End If

        ' New=True lets SQLite create the database when the file does not exist yet, and
        ' Synchronous=OFF means SQLite does not wait for disk writes to finish.
        Dim connstr As String = "data source=" & _cacheDatabaseFilename & ";Synchronous=OFF;Version=3;New=True;Flags=256"
        LogDebugMessage(String.Format("Connection string: {0}", connstr))
        _connection = New SQLiteConnection(connstr)
        ' The connection stays open for the life of this object; every command built later is
        ' attached to it.
        Me._connection.Open()
        Me._advancedLookupConnectDataLayer = New SqlLiteDataLayer(Me._connection)
        Return Me._connection
    End Function

    Private Sub LogDebugMessage(ByVal debugMessage As String)
        ' Messages reach the package log only when DebugMode is on and component metadata has been
        ' supplied.
        If DebugMode And Not ComponentMetadata Is Nothing Then
            ComponentMetadata.FireInformation(0, "Advanced Lookup Cache Connection Manager", debugMessage, "", 0, False)
        End If
    End Sub

    ''' <summary>
    ''' Matches names case-insensitively and returns the first column that matches, or Nothing when
    ''' none does.
    ''' </summary>
    Public Function FindColumnByName(ByVal columnName As String) As AdvancedLookupColumn
        For Each column As AdvancedLookupColumn In Columns
            If (String.Compare(column.Name, columnName, True) = 0) Then
                Return column
            End If
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' Builds the typed command used by the public ExecuteConnectedSearch, which relies on the
    ''' command created here. Every parameter named in the filter needs a mapping whose second
    ''' column has the same name.
    ''' </summary>
    Public Sub InitializeSearch(ByVal mappings As List(Of ZENMEFEN.TaskFactory.DimensionMerge.DtsMappingSurfaceControlWrapper.Mapping))

        LogDebugMessage("InitializeSearch Called")

        SyncLock _instanceLockHash
            InitializeSearchSqlite(mappings)
        End SyncLock
    End Sub


    Private Function GetingParameterCompareTypesForInputCriteria(ByVal criteria As String) As Dictionary(Of String, MatchTypeEnum)
        Dim result As New Dictionary(Of String, MatchTypeEnum)()
        Dim expr As Regex = New Regex("(%?@([a-zA-Z0-9-_]+)%?)")
        Dim matches As MatchCollection = expr.Matches(criteria)

        ' A filter with no parameters gives an empty dictionary, so ApplyPercentageSignsToValue
        ' returns every value as it is.
        If matches.Count = 0 Then
            Return result
        End If

        For Each regexMatch As Match In matches
            Dim filterTypeIsLike = regexMatch.Groups(1).Value
            Dim comparisonType = MatchTypeEnum.Equals

            Dim startExpr As Regex = New Regex("(%@[a-zA-Z0-9-_]+%)")
            Dim rgEq As Regex = New Regex("(@[a-zA-Z0-9-_]+%)")
            Dim rgal As Regex = New Regex("(%@[a-zA-Z0-9-_]+)")
            ' Contains is tested first because "%@x%" would also match the StartsWith and EndsWith
            ' patterns.
            If startExpr.IsMatch(filterTypeIsLike) Then
                comparisonType = MatchTypeEnum.Contains
            ElseIf rgEq.IsMatch(filterTypeIsLike) Then
                comparisonType = MatchTypeEnum.StartsWith
            ElseIf rgal.IsMatch(filterTypeIsLike) Then
                comparisonType = MatchTypeEnum.EndsWith
            End If

            If comparisonType <> MatchTypeEnum.Equals Then
                ' Group 2 is the name without "@" or "%". A parameter that appears twice with
                ' wildcards makes Dictionary.Add throw ArgumentException.
                result.Add(regexMatch.Groups(2).Value, comparisonType)
            End If
        Next

        Return result
    End Function



    ''' <summary>
    ''' Example: with Code recorded as StartsWith, the value "AB" is bound as "AB%". Names not in
    ''' the dictionary are returned unchanged.
    ''' </summary>
    Private Function ApplyPercentageSignsToValue(ByVal parameterName As String, ByVal value As String) As String
        If _comparisonTypePerParameterName.ContainsKey(parameterName) Then
            Dim parameterType As MatchTypeEnum = _comparisonTypePerParameterName(parameterName)
            Select Case parameterType
                Case MatchTypeEnum.Equals
                    Return value
                Case MatchTypeEnum.StartsWith
                    Return value + "%"
                Case MatchTypeEnum.EndsWith
                    Return "%" + value
                Case MatchTypeEnum.Contains
                    Return "%" + value + "%"
            End Select
        End If

        Return value
    End Function

    Private Function HasLikeKeyword(ByVal query As String) As Boolean
        ' Needs a space on both sides, so "LIKE" at the very start or end of the criteria is not
        ' detected.
        Return query.ToUpper().Contains(" LIKE ")
    End Function

    Private Function GetInputParameterNames() As List(Of String)
        ' Names are returned with their "@" and without duplicates, in order of first appearance.
        ' "A = @x or B = @x and C = @y" gives @x and @y.
        Dim regxparam = New Regex("(@[a-zA-Z0-9-_]+)")
        Dim parameters As MatchCollection = regxparam.Matches(_filterCriteria)
        Dim result As New List(Of String)

        For Each regexMatch As Match In parameters
            If Not result.Contains(regexMatch.Groups(1).Value) Then
                result.Add(regexMatch.Groups(1).Value)
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Initializes the lookup search and builds the search query once.
    ''' </summary>
    Private Sub InitializeSearchSqlite(ByVal mappings As List(Of ZENMEFEN.TaskFactory.DimensionMerge.DtsMappingSurfaceControlWrapper.Mapping))
        LogDebugMessage("InitializeSearchSqlite Called")

        ' Runs only while SearchQueryString is empty. A second call therefore does not rewrite the
        ' filter again.
        If String.IsNullOrEmpty(SearchQueryString) Then
            Dim searchQueryBuilder As New System.Text.StringBuilder(100)
            Dim searchQueryFieldsValues As New System.Text.StringBuilder(100)
            For Each col As AdvancedLookupColumn In _columns
                If col.UseAsOutput Then

                    If searchQueryFieldsValues.Length > 0 Then
                        searchQueryFieldsValues.Append(",")
                    End If
                    searchQueryFieldsValues.Append(String.Format("[{0}]", col.Name))
                End If
            Next
            ' With no output columns the query selects "*". The key column this brings in is
            ' dropped from results later.
            If searchQueryFieldsValues.Length = 0 Then
                searchQueryFieldsValues.Append("*")
            End If
            Dim selectClause As String = String.Format(SearchQuerySelectClause, searchQueryFieldsValues.ToString())

            _lookupCacheDbCommand = New SQLiteCommand()
            ' This opens the SQLite connection on first use.
            _lookupCacheDbCommand.Connection = GetConnection()
            'Extract parameter names to create parameters collection.
            For Each parameterName As String In GetInputParameterNames()
                Dim parameter As New SQLiteParameter()
                parameter.ParameterName = parameterName
                ' If no mapping carries this name, matchingMapping is Nothing and reading its
                ' column information on the next line throws NullReferenceException.
                Dim matchingMapping = mappings.FirstOrDefault(Function(m) m.SecondColumnName = parameterName.Replace("@", ""))
                Dim dt As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType = matchingMapping.SecondColumnInformation.DataType
                Dim parameterDbType As DbType = SharedMethods.GetDbType(SharedMethods.BufferTypeToDataRecordType(SharedMethods.ConvertBufferDataTypeToFitManaged(dt, False)))
                ' Guid and date/time parameters are bound as text. ExecuteSearchByColumn likewise
                ' turns Guid inputs into strings.
                If parameterDbType = DbType.Guid Or parameterDbType = DbType.Date Or parameterDbType = DbType.DateTime Or parameterDbType = DbType.DateTime2 Or parameterDbType = DbType.DateTimeOffset Then
                    parameterDbType = DbType.String
                End If
                parameter.DbType = parameterDbType
                _lookupCacheDbCommand.Parameters.Add(parameter)
            Next

            ' Order matters: between(...) forms are rewritten before lone #date# literals, because
            ' the date form of between contains #...# markers of its own.
            SetBetweenCondVals()
            SetParameterModifiers()
            SetDbKeywordsTaken()

            ' Runs after SetParameterModifiers, which only unquotes plain '@x', so wildcard forms
            ' such as '%@x%' are still present for detection here.
            _comparisonTypePerParameterName = GetingParameterCompareTypesForInputCriteria(_filterCriteria)
            _hasLikeKeyword = HasLikeKeyword(_filterCriteria)
            If _hasLikeKeyword Then
                ' Example: "Name LIKE '%@Name%'" becomes "Name LIKE @Name", and the wildcards move
                ' into the bound value instead.
                _filterCriteria = RemoveParameterNamePrefix(_filterCriteria)
            End If
            searchQueryBuilder.Append(_FilterCriteria)
            _lookupCacheDbCommand.Prepare()
            Try
                ' A query that can return no rows still fails with "no such table" when the cache
                ' table was never created, which turns into a clearer error below.
                _lookupCacheDbCommand.CommandText = String.Format(Me.SearchQuerySelectClause, "*") + " 1=0 "
                Dim cnt = _lookupCacheDbCommand.ExecuteNonQuery()
            Catch ex As Exception
                If ex.Message.Contains("no such table") Then

                    Throw New Exception("The metadata for the lookup has not been initialized. Fill the lookup metadata using an 'Advanced Lookup Cache Transform' component. ")
                Else
                    Throw
                End If

            End Try

            ' Example: output columns Name and Code with filter "Id = @Id" give "select
            ' [Name],[Code] from table1 where Id = @Id order by ThePrimaryKey__ asc".
            SearchQueryString = selectClause + searchQueryBuilder.ToString() + SearchQueryOrderByClause

            LogDebugMessage("Search Query: " + SearchQueryString)
        End If
    End Sub

    ''' <summary>
    ''' Replace named parameters prefixed by '
    ''' Search for ''@paramname'' and replace them with '@paramname'
    ''' </summary>
    ''' <param name="query"></param>
    ''' <returns></returns>
    Private Function RemoveParameterNamePrefix(ByVal query As String) As String
        Dim prefixRegex = New Regex("'%?(@[a-zA-Z0-9-_]+)%?'")
        Return prefixRegex.Replace(query, "$1")
    End Function

    ''' <summary>
    ''' Builds the same query as InitializeSearchSqlite, but its parameters get no DbType and no
    ''' mappings are needed. Unlike that path, it rebuilds SearchQueryString and rewrites the filter
    ''' each time it is called.
    ''' </summary>
    Private Sub InitializeDisconnectedSQLiteSearch()
        LogDebugMessage("InitializeDisconnectedSQLiteSearch called")

        Dim queryBuilder = New System.Text.StringBuilder(100)
        Dim searchQueryFieldsValues As New System.Text.StringBuilder(100)
        For Each col As AdvancedLookupColumn In _columns
            If col.UseAsOutput Then

                If searchQueryFieldsValues.Length > 0 Then
                    searchQueryFieldsValues.Append(",")
                End If
                searchQueryFieldsValues.Append(String.Format("[{0}]", col.Name))
            End If
        Next
        If searchQueryFieldsValues.Length = 0 Then
            searchQueryFieldsValues.Append("*")
        End If


        SetBetweenCondVals()
        SetParameterModifiers()
        SetDbKeywordsTaken()

        ' Assigning rather than appending resets any earlier query before the WHERE text is added
        ' below.
        SearchQueryString = String.Format(SearchQuerySelectClause, searchQueryFieldsValues.ToString())

        _comparisonTypePerParameterName = GetingParameterCompareTypesForInputCriteria(_filterCriteria)
        _hasLikeKeyword = HasLikeKeyword(_filterCriteria)
        If _hasLikeKeyword Then
            _filterCriteria = RemoveParameterNamePrefix(_filterCriteria)
        End If

        queryBuilder.Append(_FilterCriteria)

        _lookupCacheDbCommand = New SQLiteCommand()

        ' Parameters are created after the filter rewrite, and their names keep the "@" prefix
        ' used by the search methods.
        For Each parameterName As String In GetInputParameterNames()
            Dim parameter As New SQLiteParameter()
            parameter.ParameterName = parameterName
            Dim addedParamIndex = _lookupCacheDbCommand.Parameters.Add(parameter)
        Next

        SearchQueryString += queryBuilder.ToString() + SearchQueryOrderByClause


        LogDebugMessage("Search Query: " + SearchQueryString)

        _lookupCacheDbCommand.Connection = GetConnection()
        _lookupCacheDbCommand.Prepare()

        Try
            ' Same missing-table probe as the connected path. The ORDER BY also checks that the
            ' key column exists.
            _lookupCacheDbCommand.CommandText = String.Format(Me.SearchQuerySelectClause, "*") + " 1=0 " + SearchQueryOrderByClause
            Dim cnt = _lookupCacheDbCommand.ExecuteNonQuery()
        Catch ex As Exception
            If ex.Message.Contains("no such table") Then

                Throw New Exception("The metadata for the disconnected lookup has not been initialized. Fill the lookup metadata using an 'Advanced Lookup Cache Transform' component. ")
            Else
                Throw
            End If

        End Try


        _initialized = True
    End Sub

    Private Sub SetParameterModifiers()
        Dim regxparam = New Regex("'(@[a-zA-Z0-9-_\s]+)'", RegexOptions.IgnoreCase)
        Dim parameters As MatchCollection = regxparam.Matches(_filterCriteria)

        For Each regexMatch As Match In parameters
            Dim fullMatch As String = regexMatch.Groups(0).Value.ToString()
            Dim inputParamName As String = regexMatch.Groups(1).Value.ToString()

            ' String.Replace changes every occurrence of the quoted text, so repeats of the same
            ' parameter are all handled in one pass.
            _filterCriteria = _filterCriteria.Replace(fullMatch, inputParamName)
        Next
    End Sub

    ''' <summary>
    ''' Returns the replacement text for the first match only, or an empty string when there is
    ''' none. SetBetweenCondVals uses the result just as a "found" test.
    ''' </summary>
    Private Function SearchUsingRegex(ByVal filowithBetweenCondition As String, ByVal expression As Regex, ByVal stringBetweenSeparatorGroup As Integer, ByVal valueGroup As Integer, ByVal functionReplacePattern As String) As String

        ' the matched values are applied to the replacement pattern as format arguments
        Dim regexMatch As Match = expression.Match(filowithBetweenCondition)
        ' Regex.Match returns a Match object even when nothing is found, so Success is the test
        ' that decides.
        If regexMatch Is Nothing Then
            Return String.Empty
        End If

        If Not regexMatch.Success Then
            Return String.Empty
        End If

        Dim funcName As String = regexMatch.Groups(stringBetweenSeparatorGroup).Value
        Dim funcValue As String = regexMatch.Groups(valueGroup).Value
        Return String.Format(functionReplacePattern, funcName, funcValue)

    End Function

    Private Sub SetBetweenCondVals()

        ' Three forms are handled: between('@a','@b') becomes "between @a and @b", a pair of
        ' #date# values becomes a quoted SQL between, and between(1,10) becomes "between 1 and
        ' 10".
        Dim betweenExpressions() As String = {"between\('(@[a-zA-Z0-9-_\s]+)'\s?,\s?'(@[a-zA-Z0-9-_\s]+)'\)",
                                              "between\(#(\d{4}-\d{2}-\d{2}(\s\d{2}:\d{2}:\d{2}\s?(am|pm)?)?)#\s?,\s?#(\d{4}-\d{2}-\d{2}(\s\d{2}:\d{2}:\d{2}\s?(am|pm)?)?)#\)",
                                              "between\(([0-9.]+)\s?,\s?([0-9.]+)\)"}
        Dim functionReplacers As String() = {"between {0} and {1}",
                                             "between '{0}' and '{1}'",
                                             "between {0} and {1}"}
        ' In the date pattern the second date is group 4, because groups 2 and 3 are the optional
        ' time and am/pm inside the first date.
        Dim groups = New Integer(,) {{1, 2}, {1, 4}, {1, 2}}

        For i As Integer = 0 To betweenExpressions.Length - 1 Step 1
            Dim betweenExpression = betweenExpressions(i)
            Dim expression = New Regex(betweenExpression, RegexOptions.IgnoreCase)

            Dim val As String = SearchUsingRegex(_filterCriteria, expression, groups(i, 0), groups(i, 1), functionReplacers(i))
            If Not String.IsNullOrEmpty(val) Then
                Dim index As Integer = i
                ' Regex.Replace rewrites every occurrence of this form, not just the first one
                ' found above.
                _filterCriteria = expression.Replace(_filterCriteria, Function(m) String.Format(functionReplacers(index), m.Groups(groups(index, 0)).Value, m.Groups(groups(index, 1)).Value))
            End If
        Next
    End Sub

    Private Sub SetDbKeywordsTaken()
        ' Only dates with an optional 24-hour time are matched here; the am/pm forms are handled
        ' only inside between(...).
        Dim expression = New Regex("#(\d{4}\-\d{2}\-\d{2}(\s\d{2}:\d{2}:\d{2})?)#", RegexOptions.IgnoreCase)
        Dim regexMatch As Match = expression.Match(_filterCriteria)
        If regexMatch Is Nothing Then
            Return
        End If

        If Not regexMatch.Success Then
            Return
        End If

        ' "#yyyy-mm-dd#" becomes "'yyyy-mm-dd'", for every date in the criteria.
        _filterCriteria = expression.Replace(_filterCriteria, "'$1'")

    End Sub

    Private Sub InitializeDisconnectedSearch()
        LogDebugMessage("InitializeDisconnectedSearch called")

        InitializeDisconnectedSQLiteSearch()
        _initialized = True
    End Sub

    ''' <summary>
    ''' Binds the given values to the command built by InitializeSearch and runs it. Returns Nothing
    ''' when no row matches.
    ''' </summary>
    Public Function ExecuteConnectedSearch(ByVal ParamArray inputParameterObjects() As InputParameterSearch) As List(Of KeyValuePair(Of String, Object))
        SyncLock _instanceLockHash
            Return ExecuteDisconnectedSqlLiteSqlServerSearch(inputParameterObjects)
        End SyncLock
    End Function

    Private Function ExecuteDisconnectedSqlLiteSqlServerSearch(ByVal ParamArray searchParameters() As InputParameterSearch) As List(Of KeyValuePair(Of String, Object))

        ' Kept only so that error messages can show the query text that was run.
        Dim currentQuery = SearchQueryString
        For Each inputParam As InputParameterSearch In searchParameters
            If String.IsNullOrEmpty(inputParam.Value) Then
                ' An empty value is bound as NULL. Under SQL rules a comparison with NULL using
                ' "=" is never true, so such a lookup finds no row.
                _lookupCacheDbCommand.Parameters("@" + inputParam.ParameterName).Value = DBNull.Value
            Else
                If _hasLikeKeyword Then
                    _lookupCacheDbCommand.Parameters("@" + inputParam.ParameterName).Value = ApplyPercentageSignsToValue(inputParam.ParameterName, inputParam.Value)
                Else
                    _lookupCacheDbCommand.Parameters("@" + inputParam.ParameterName).Value = inputParam.Value
                End If

            End If
        Next

        Dim rdr As SQLiteDataReader = Nothing
        Try
            ' Set on every call because the initialize methods leave the missing-table probe as
            ' the CommandText.
            _lookupCacheDbCommand.CommandText = SearchQueryString
            rdr = CType(_lookupCacheDbCommand.ExecuteReader(), SQLiteDataReader)
            Dim recordCounter As Integer = 1

            Dim output As New List(Of KeyValuePair(Of String, Object))

            ' loop through the results
            Do While rdr.Read()
                ' output one line of the table output
                If recordCounter > 1 AndAlso _MultipleMatchPolicy = Enums.LookupCacheMultipleMatchPolicy.Use_First_Value Then
                    Exit Do
                End If

                If recordCounter > 1 AndAlso _MultipleMatchPolicy = Enums.LookupCacheMultipleMatchPolicy.Report_Error Then
                    ' This exception is caught by the Catch below and rethrown with the parameter
                    ' values attached.
                    Throw New Exception("Multiple lookup values detected with the Multiple Match policy set to Report_Error")
                End If
                If recordCounter > 1 AndAlso _MultipleMatchPolicy = Enums.LookupCacheMultipleMatchPolicy.Use_Last_Value Then
                    ' Use_Last_Value keeps only the latest row. For any other policy value, the
                    ' fields of every matching row are appended to one list.
                    output.Clear()
                End If


                For i As Integer = 0 To rdr.FieldCount - 1
                    Dim fieldName As String = rdr.GetName(i)
                    If fieldName <> _primaryKeyColumnName Then
                        Dim val As Object = rdr(i)
                        output.Add(New KeyValuePair(Of String, Object)(fieldName, GetTaskFactoryTypedValue(fieldName, rdr(i))))
                    End If
                Next
                recordCounter += 1
            Loop

            ' The counter starts at 1, so 1 here means no row was read. Nothing is returned rather
            ' than an empty list.
            If recordCounter = 1 Then
                Return Nothing
            End If

            Return output

        Catch ex As Exception
            If ex.Message.Contains("Multiple lookup") Then

                Dim listOfParameters As String = String.Empty
                For Each inputparam In searchParameters
                    If listOfParameters.Length > 0 Then
                        listOfParameters += ","
                    End If
                    ' Example: parameters Id = 5 and Code = A produce "Id = 5,Code = A".
                    listOfParameters += String.Format("{0} = {1}", inputparam.ParameterName, inputparam.Value)
                Next

                Throw New Exception("Multiple lookup records were found for the following parameter values:" + listOfParameters + ". Multiple Match Policy set to Report Error")
            End If
            If _debugMode Then
                ' In debug mode the full exception text including the stack trace is kept;
                ' otherwise only the message. The connection string shows the cache file path.
                Throw New Exception(String.Format("Error occurred while searching the SQLite database: FileName: {0}, Current Search Query: {1}, Error: {2}", _connection.ConnectionString, currentQuery, ex.ToString()))
            Else
                Throw New Exception(String.Format("Error occurred while searching the SQLite database: FileName: {0}, Current Search Query: {1}, Error: {2}", _connection.ConnectionString, currentQuery, ex.Message))
            End If
        Finally
            If Not rdr Is Nothing Then
                If Not rdr.IsClosed Then
                    rdr.Close()
                End If
            End If
        End Try

    End Function

    ''' <summary>
    ''' DBNull passes through. The column's declared data type decides the conversion, and the field
    ''' name must match a column name exactly or the dictionary lookup throws KeyNotFoundException.
    ''' </summary>
    Private Function GetTaskFactoryTypedValue(ByVal columnName As String, ByVal val As Object) As Object
        If val Is DBNull.Value Then
            Return DBNull.Value
        End If

        Dim returnedDataTypeAsDtsType = _columns(_inputParameterColumnIndexes(columnName)).DataType

        ' only the guid value type is retrieved by a 'SQLiteParameter'
        ' all other types (for example datetime) are returned as strings
        ' the conversion is performed accordingly
        Select Case returnedDataTypeAsDtsType
            Case Enums.DataTypeEnum.DT_GUID
                Return New Guid(val.ToString())
            Case Enums.DataTypeEnum.DT_DBTIMESTAMPOFFSET
                Return DateTimeOffset.Parse(val.ToString())

            Case Enums.DataTypeEnum.DT_DBTIME
                ' The time of day is parsed as a DateTime and then rebuilt as a TimeSpan from its
                ' hour, minute, second and millisecond parts.
                Dim valDate As DateTime = DateTime.Parse(val.ToString())
                Return TimeSpan.Parse(String.Format("{0}:{1}:{2}.{3}", valDate.Hour, valDate.Minute, valDate.Second, valDate.Millisecond))
            Case Else
                Return val
        End Select
    End Function

    ''' <summary>
    ''' Runs with the values already bound by ExecuteSearchByColumn. The nested SyncLock is allowed
    ''' because Monitor locks can be re-entered by the same thread.
    ''' </summary>
    Private Function ExecuteDisconnectedSqlLiteSqlServerSearch(ByVal currentQuery As String) As List(Of KeyValuePair(Of String, Object))

        SyncLock _instanceLockHash
            _lookupCacheDbCommand.CommandText = currentQuery

            ' Created outside the Try, so a failing ExecuteReader throws before there is any
            ' reader to close.
            Dim rdr As SQLiteDataReader = CType(_lookupCacheDbCommand.ExecuteReader(), SQLiteDataReader)
            Try
                Dim recordCounter As Integer = 1

                Dim output As New List(Of KeyValuePair(Of String, Object))

                ' loop through the results
                While rdr.Read()
                    ' output one line of the table output
                    If recordCounter > 1 Then
                        If _MultipleMatchPolicy = Enums.LookupCacheMultipleMatchPolicy.Use_First_Value Then
                            Exit While
                        End If
                    End If

                    If recordCounter > 1 AndAlso _MultipleMatchPolicy = Enums.LookupCacheMultipleMatchPolicy.Report_Error Then
                        Throw New Exception("Multiple lookup values detected with the Multiple Match policy set to Report_Error")
                    End If
                    If recordCounter > 1 AndAlso _MultipleMatchPolicy = Enums.LookupCacheMultipleMatchPolicy.Use_Last_Value Then
                        output.Clear()
                    End If


                    For i As Integer = 0 To rdr.FieldCount - 1
                        Dim fn As String = rdr.GetName(i)
                        If fn <> _primaryKeyColumnName Then
                            ' NULL stays DBNull; other values are turned into strings before conversion.
                            output.Add(New KeyValuePair(Of String, Object)(fn, GetTaskFactoryTypedValue(fn, If(rdr.IsDBNull(i), CObj(DBNull.Value), rdr(i).ToString()))))
                        End If
                    Next
                    recordCounter += 1
                End While
                ' Closed before the empty-result check. The Finally block sees IsClosed and does
                ' not close it again.
                rdr.Close()
                If recordCounter = 1 Then
                    Return Nothing
                End If

                Return output

            Catch
                Throw
            Finally
                If Not rdr Is Nothing Then
                    If Not rdr.IsClosed Then
                        rdr.Close()
                    End If
                End If
            End Try

            Return Nothing
        End SyncLock
    End Function


    ''' <summary>
    ''' Passing Nothing as the column name makes the search return the first output value.
    ''' </summary>
    Public Function ExecuteSearch(ByVal ParamArray inputParameterValues() As Object) As Object
        Return ExecuteSearchByColumn(Nothing, inputParameterValues)
    End Function

    ''' <summary>
    ''' Binds values by position to the configured input parameters, runs the search, and returns
    ''' one value: the first output column when no name is given, otherwise the column whose name
    ''' matches case-insensitively.
    ''' </summary>
    Public Function ExecuteSearchByColumn(ByVal columnName As String, ByVal ParamArray inputParameterValues() As Object) As Object
        SyncLock _instanceLockHash
            If (Not Me._initialized) Then
                InitializeDisconnectedSearch()
            End If

        ' we need to build a KeyValuePair
        Dim currentQuery As String = SearchQueryString

        ' Example: with parameters Id and Code, ExecuteSearch(5, "A") binds @Id = 5 and @Code =
        ' "A". When the counts differ, nothing is bound and the values from the previous call stay
        ' in place.
        If inputParameterValues.Length = _InputParameters.Count Then
            Dim ctr As Integer = 0
            For Each param As InputParameter In _InputParameters
                ' A Nothing input returns Nothing without running the query. Parameters bound
                ' earlier in this loop keep their new values.
                If inputParameterValues(ctr) Is Nothing Then
                    Return Nothing
                End If
                If TypeOf inputParameterValues(ctr) Is Guid Then
                    _lookupCacheDbCommand.Parameters("@" + param.ParameterName).Value = inputParameterValues(ctr).ToString()
                Else
                    _lookupCacheDbCommand.Parameters("@" + param.ParameterName).Value = inputParameterValues(ctr)
                End If

                ctr += 1
            Next
        End If

        ' The String argument selects the private String overload, not the public ParamArray one.
        Dim outputValues As List(Of KeyValuePair(Of String, Object)) = ExecuteConnectedSearch(currentQuery)
        If Not outputValues Is Nothing Then
            If outputValues.Count > 0 Then
                If String.IsNullOrEmpty(columnName) Then
                    ' The first output follows the SELECT order, which is the order of UseAsOutput
                    ' columns in _columns.
                    Return outputValues(0).Value
                Else
                    For Each col As KeyValuePair(Of String, Object) In outputValues
                        If String.Compare(col.Key, columnName, True) = 0 Then
                            Return col.Value
                        End If
                    Next

                    ' Thrown only when a row was found but none of its fields has the requested
                    ' name.
                    Throw New Exception(String.Format("Column '{0}' was not found in the output columns of the connection manager", columnName))
                End If
            End If
        End If

        End SyncLock

        Return Nothing
    End Function

    Private Function ExecuteConnectedSearch(ByVal currentQuery As String) As List(Of KeyValuePair(Of String, Object))
        Return ExecuteDisconnectedSqlLiteSqlServerSearch(currentQuery)
    End Function

    Public Overrides Function Validate(ByVal infoEvents As IDTSInfoEvents) As DTSExecResult
        Return MyBase.Validate(infoEvents)
    End Function

#End Region

#Region "Task Factory Properties"

    ''' <summary>
    ''' The default matches the fallback used in LoadPropertiesFromConnectionString, so a fresh
    ''' instance uses the in-memory cache.
    ''' </summary>
    <TaskProperty()>
    Public Property UseMemoryCache() As Boolean = True

    ''' <summary>
    ''' The search methods read the auto-property's backing field _MultipleMatchPolicy directly.
    ''' </summary>
    <TaskProperty()>
    Public Property MultipleMatchPolicy() As Enums.LookupCacheMultipleMatchPolicy = Enums.LookupCacheMultipleMatchPolicy.Use_First_Value

    ''' <summary>
    ''' Visual Basic names are case-insensitive, so this auto-property's backing field is the
    ''' _cacheDatabaseFilename that GetConnection assigns. After connecting, the property reports
    ''' the path actually chosen, and ReleaseConnection deletes that same file.
    ''' </summary>
    <TaskProperty()>
    Public Property CacheDatabaseFileName() As String = String.Empty
#End Region
End Class
End Namespace
