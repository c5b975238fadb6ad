' Runs as an SSIS task that reads a list of package configurations from an XML string held in a
' package variable, picks out configured values wrapped in encryption tags, decrypts them, and
' writes the plain values into package variables or connection manager properties at run time.
' Execute first resolves the key text from KeySource into _mUserKeyValue, then DecodeConfigInfo
' walks each conf node and sends file configurations to SetObjectValuesFromXmlFile and SQL Server
' configurations to SetObjectValuesFromSqlTable. Both end in SetObjectValueFromPackagePath, which
' parses the package path and calls GetDValue to strip the tags and decrypt. Warnings go through
' the component events stored by Validate. ContinueOnFailure decides whether a failed
' configuration becomes a warning or fails the task.
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Text
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Collections.Generic
Imports System.IO

Namespace DecryptConfigurationTask
    ''' <summary>
    ''' Registers the class with the SSIS designer as a control-flow task; its settings are stored
    ''' through IDTSComponentPersist, which is implemented at the end of the class.
    ''' </summary>
    <DtsTask(DisplayName:="TF SecureConfig Task", _
       Description:="Task used by secure config to process encrypted configurations", _
       TaskContact:="SecureConfig Task;Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.vendor.example;support@vendor.example", _
       IconResource:="ZENMEFEN.TaskFactory.secrecy.ico", _
       TaskType:="DTS100")> _
    <EditorBrowsable(ComponentModel.EditorBrowsableState.Never), _
    Guid("4406A269-84CE-4ad4-B956-4253030E0E97")> _
    Public Class DecryptConfigurationTask
        Inherits Microsoft.SqlServer.Dts.Runtime.Task
        Implements IDTSComponentPersist
        ''' <summary>
        ''' Runtime objects stored by Validate and Execute so that the private helpers can reach
        ''' variables, connection managers and event reporting without extra parameters.
        ''' </summary>
        Private _mVariables As VariableDispenser
        Private _mConnections As Connections
        Private _mEvents As IDTSComponentEvents
        ''' <summary>
        ''' Name of the package variable whose value is the configuration list XML read by
        ''' DecodeConfigInfo.
        ''' </summary>
        Private _mConfigInfoVariable As String = String.Empty
        Private _mKeySource As KeySourceEnum = DecryptConfigurationTask.KeySourceEnum.DefaultKey
        Private _mKeySourceValue As String = String.Empty
        ''' <summary>
        ''' Key text resolved in Execute and read by DecryptData for every keyed decryption, so
        ''' Execute must set it before any value is decoded.
        ''' </summary>
        Private _mUserKeyValue As String = String.Empty
        ''' <summary>
        ''' When True, a failing configuration raises a warning and the task goes on with the rest;
        ''' when False, the exception reaches Execute and the task fails.
        ''' </summary>
        Private _mContinueOnFailure As Boolean = True
        'Encryption Tag Strings
        Private ENC_HDRSTR As String = "#0"
        Private ENC_HDREND As String = "1#"
        Private ENC_VALEND As String = "#2#"
        Private ENC_BASE64 As String = "f0"
        Private ENC_DEFAULTKEY As String = "f1"
        Private ENC_USERKEY As String = "f2"

        Sub New()


        End Sub

#Region " Properties "

        ''' <summary>
        ''' Secure Config information from XML provided by Secure Config Task
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <TaskPropertyAttribute()> _
        Public Property ConfigurationInformationVariable() As String
            Get
                Return _mConfigInfoVariable
            End Get
            Set(ByVal value As String)
                _mConfigInfoVariable = value
            End Set
        End Property

        ''' <summary>
        ''' Continue on Error option
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        <TaskPropertyAttribute()> _
        Public Property ContinueOnFailure() As Boolean
            Get
                Return _mContinueOnFailure
            End Get
            Set(ByVal value As Boolean)
                _mContinueOnFailure = value
            End Set
        End Property

        ''' <summary>
        ''' Chooses how Execute obtains the key text. Only DefaultKey, DirectInput and Variable have
        ''' a branch there.
        ''' </summary>
        <TaskPropertyAttribute()> _
        Public Property KeySource() As KeySourceEnum
            Get
                Return _mKeySource
            End Get
            Set(ByVal value As KeySourceEnum)
                _mKeySource = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the key text itself for DirectInput, or the name of the variable that holds it for
        ''' Variable.
        ''' </summary>
        <TaskPropertyAttribute()> _
        Public Property KeySourceValue() As String
            Get
                Return _mKeySourceValue
            End Get
            Set(ByVal value As String)
                _mKeySourceValue = value
            End Set
        End Property

#End Region

#Region " Task Methods "

        ''' <summary>
        ''' Stores the runtime objects, including the events used later for warnings, and fails
        ''' validation when no configuration variable name has been entered.
        ''' </summary>
        Public Overrides Function Validate(ByVal connections As Connections, ByVal variableDispenser As VariableDispenser, ByVal componentEvents As IDTSComponentEvents, ByVal log As IDTSLogging) As DTSExecResult

            Me._mConnections = connections
            Me._mVariables = variableDispenser
            Me._mEvents = componentEvents

            If (_mConfigInfoVariable Is Nothing OrElse _mConfigInfoVariable.Length = 0) Then
                componentEvents.FireError(0, "Validate", "Please enter the configuration information variable", String.Empty, 0)
                Return DTSExecResult.Failure
            End If

            ' All other checks are left to the base task.
            Return MyBase.Validate(connections, variableDispenser, componentEvents, log)
        End Function

        ''' <summary>
        ''' Load the configuration information XML from the variable and read configurations one by one.
        ''' </summary>
        ''' <param name="connections"></param>
        ''' <param name="variableDispenser"></param>
        ''' <param name="componentEvents"></param>
        ''' <param name="log"></param>
        ''' <param name="transaction"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function Execute(ByVal connections As Connections, ByVal variableDispenser As VariableDispenser, ByVal componentEvents As IDTSComponentEvents, ByVal log As IDTSLogging, ByVal transaction As Object) As DTSExecResult

            Try
                Me._mConnections = connections
                Me._mVariables = variableDispenser

                ' With Connection or EnvironmentVariable no branch matches, so _mUserKeyValue
                ' keeps the value it already held, which is initially an empty string.
                If (_mKeySource = DecryptConfigurationTask.KeySourceEnum.DefaultKey) Then
                    ' DefaultKey uses the fixed key text embedded here.
                    _mUserKeyValue = "<DEFAULT-ENCRYPTION-KEY>"
                ElseIf (_mKeySource = DecryptConfigurationTask.KeySourceEnum.DirectInput) Then
                    _mUserKeyValue = _mKeySourceValue
                ElseIf (_mKeySource = DecryptConfigurationTask.KeySourceEnum.Variable) Then
                    ' With Variable, the key is the string value of the variable named by
                    ' KeySourceValue.
                    _mUserKeyValue = SharedMethods.GetVariable(_mVariables, _mKeySourceValue).ToString()
                End If

                ' The count of applied values is not used. The task reports Success even when some
                ' configurations only raised warnings.
                DecodeConfigInfo(_mContinueOnFailure)

                Return DTSExecResult.Success

            Catch ex As Exception
                ' Any exception that gets this far, including one rethrown when ContinueOnFailure
                ' is False, is raised as a task error and fails the run.
                componentEvents.FireError(0, "Execute", ex.Message, String.Empty, 0)
                Return DTSExecResult.Failure
            End Try

        End Function

        ''' <summary>
        ''' Reads configuration information from the XML and applies secure configurations to runtime
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function DecodeConfigInfo(ByVal bContinueOnFailure As Boolean) As Integer
            ' Running total across all conf nodes. It is returned to Execute, which ignores it.
            Dim iTotal As Integer
            Dim iConfigurationTotal As Integer

            Dim configString As String = String.Empty
            Dim configName As String = String.Empty

            Try

                ' Expects XML with an xml element holding conf children, each with typ, confstr
                ' and name attributes.
                Dim configurationInformation As String = SharedMethods.GetVariable(_mVariables, _mConfigInfoVariable).ToString()
                Dim confDocument As New XmlDocument
                ' With no resolver, the document cannot fetch external resources while it loads.
                confDocument.XmlResolver = Nothing
                confDocument.LoadXml(configurationInformation)
                Dim configurationList As XmlNodeList

                ' The XPath matches an xml element at any depth, not only at the root.
                configurationList = confDocument.SelectNodes("//xml/conf")
                Dim configType As enumDTSConfigurationType
                For Each confNode As XmlNode In configurationList
                    ' Each conf node has its own handler, so with ContinueOnFailure one bad node
                    ' is reported and the loop moves on to the next.
                    Try

                        ' Reset per node so that an unsupported type or a failed node adds zero to
                        ' the total.
                        iTotal = 0
                        ' typ must be numeric and match enumDTSConfigurationType. A missing
                        ' attribute makes .Value throw, and the per-node handler catches it.
                        configType = Convert.ToInt32(confNode.Attributes("typ").Value)
                        configString = confNode.Attributes("confstr").Value
                        configName = confNode.Attributes("name").Value

                        ' Only the file and SQL Server types, direct and indirect, are processed;
                        ' every other type is skipped without a warning. confstr is passed on
                        ' unchanged as a file path or a SQL configuration string.
                        If configType = enumDTSConfigurationType.ConfigFile OrElse configType = enumDTSConfigurationType.IConfigFile Then
                            iTotal = ApplySecureConfigFromXml(configString, bContinueOnFailure)
                        ElseIf configType = enumDTSConfigurationType.SqlServer OrElse configType = enumDTSConfigurationType.ISqlServer Then
                            iTotal = ApplySecureConfigFromSql(configString, bContinueOnFailure)
                        End If

                        iConfigurationTotal += iTotal

                    Catch ex As Exception
                        If bContinueOnFailure Then
                            _mEvents.FireWarning(0, "", String.Format("Failed to load configuration {0} [{1}] due to the following error. {2}", configName, configString, ex.Message), "", 0)

                        Else
                            Throw ex
                        End If
                    End Try

                Next

                ' Sum of values applied across all handled configurations.
                Return iConfigurationTotal
            Catch ex As Exception
                If bContinueOnFailure Then
                    _mEvents.FireWarning(0, "", String.Format("Failed to load one or more configurations. {0}", ex.Message), "", 0)

                Else
                    Throw ex
                End If
            End Try

            ' Reached only after an outer failure was turned into a warning.
            Return 0
        End Function

        ''' <summary>
        ''' Returns the number of secure values applied from one configuration file, or 0 after a
        ''' warning.
        ''' </summary>
        Private Function ApplySecureConfigFromXml(ByVal confstr As String, ByVal bContinueOnFailure As Boolean) As Integer

            Try
                ' A missing file is turned into an exception so that it takes the same
                ' warning-or-rethrow route as other failures.
                If Not (File.Exists(confstr)) Then
                    Throw New ApplicationException(String.Format("Config file {0} doesn't exist", confstr))
                End If

                Return SetObjectValuesFromXmlFile(confstr)


            Catch ex As Exception
                If bContinueOnFailure Then
                    _mEvents.FireWarning(0, "", String.Format("Failed to load one or more configurations. {0}", ex.Message), "", 0)
                Else
                    Throw ex
                End If
            End Try
            Return 0
        End Function

        ''' <summary>
        ''' Splits the SQL Server configuration string into connection, table and filter, then
        ''' applies the matching secure rows from that table.
        ''' </summary>
        Private Function ApplySecureConfigFromSql(ByVal confstr As String, ByVal bContinueOnFailure As Boolean) As Integer

            Try
                Dim sConnection As String = ""
                Dim sFilter As String = ""
                Dim sTable As String = ""

                ParseSqlServerConfigurationString(confstr, sConnection, sTable, sFilter)
                ' The connection name is looked up in the runtime Connections collection. If the
                ' name is unknown, the lookup throws and the handler below deals with it.
                Return SetObjectValuesFromSqlTable(_mConnections(sConnection), sTable, sFilter, bContinueOnFailure)
            Catch ex As Exception
                If bContinueOnFailure Then
                    _mEvents.FireWarning(0, "", String.Format("Failed to load one or more configurations. {0}", ex.Message), "", 0)
                Else
                    Throw ex
                End If
            End Try
            Return 0
        End Function

        ''' <summary>
        ''' Reads the specified file and returns the string
        ''' </summary>
        ''' <param name="filePath">The file to read.</param>
        ''' <returns>The contents of the file as a string</returns>
        ''' <remarks></remarks>
        Function ReadFile(ByVal filePath As [String]) As String
            ' The reader is closed in Finally, so the file handle is released even when ReadToEnd
            ' throws.
            Dim reader As StreamReader = Nothing
            Try
                reader = New StreamReader(filePath)
                Return reader.ReadToEnd()
            Finally
                If (reader IsNot Nothing) Then
                    reader.Close()
                End If
            End Try
        End Function

        ''' <summary>
        ''' Groups the Configuration nodes of a configuration file into ArrayLists keyed by their
        ''' ConfiguredType attribute. Nodes with the same type share one list, and the first child
        ''' of each node is kept as its value node.
        ''' </summary>
        Private Shared Function ReadConfigurationItems(ByVal configList As XmlNodeList) As Hashtable
            Dim ht As Hashtable = New Hashtable(configList.Count)
            For Each configNode As XmlNode In configList
                ' in one configuration we could have set several values for properties
                Dim configItemList As ArrayList = Nothing

                ' A missing ConfiguredType, Path or ValueType attribute throws here. The exception
                ' leaves this method and abandons the whole file in SetObjectValuesFromXmlFile.
                Dim confType As String = configNode.Attributes("ConfiguredType").Value

                If (ht.ContainsKey(confType)) Then
                    configItemList = TryCast(ht(confType), ArrayList)
                Else
                    configItemList = New ArrayList()
                    ht.Add(confType, configItemList)
                End If

                Dim path As String = configNode.Attributes("Path").Value

                Dim type As String = configNode.Attributes("ValueType").Value

                ' The constructor resolves ValueType to a System type and throws for an unknown
                ' name, which also abandons the whole file.
                Dim ci As DecryptConfigurationTask.ConfigurationItem = New DecryptConfigurationTask.ConfigurationItem(path, type, configNode.FirstChild)

                configItemList.Add(ci)
            Next
            Return ht
        End Function

#End Region

#Region " Sql and Xml Parse "

        '''<summary>
        '''<para>Parses sqlserver id-configurationstring into valid connection, table name and filter
        '''example expression where ID_SQL=ID_CX;[SQLTABLE];EXEC_GGC=true
        '''ID_SQL=ID_CX       :connection manager name at the runtime
        '''[SQLTABLE]         :table name
        '''EXEC_GGC=TRUE      :filter, if key without value than, the filter is "key = 'TRUE'", it handles the commas</para>
        ''' <param name="configurationString">Config string</param>
        ''' <param name="connectionName"></param>
        ''' <param name="tableName"></param>
        ''' <param name="filter"></param>
        ''' <remarks></remarks>
        ''' 
        Private Sub ParseSqlServerConfigurationString(ByVal configurationString As String, ByRef connectionName As String, ByRef tableName As String, ByRef filter As String)

            ' Each call removes one segment from the front of the ByRef string, so the order
            ' connection, table, filter matters. For example, "ID_CX;[SQLTABLE];EXEC_GGC" gives
            ' "ID_CX", then "[SQLTABLE]" with its brackets kept, then "EXEC_GGC".
            connectionName = GetFirstSqlConfigString(configurationString)
            tableName = GetFirstSqlConfigString(configurationString)
            filter = GetFirstSqlConfigString(configurationString)

        End Sub

        ''' <summary>
        ''' Returns the text before the first unquoted semicolon and removes that text and the
        ''' semicolon from configurationString. A segment quoted from its first character may
        ''' contain semicolons, and a doubled quote inside it stands for one quote. For example,
        ''' "\"a;b\";T" returns "a;b" and leaves "T".
        ''' </summary>
        Private Function GetFirstSqlConfigString(ByRef configurationString As String) As String
            If (String.IsNullOrEmpty(configurationString)) Then
                Return [String].Empty
            End If

            Dim str As StringBuilder = New StringBuilder()
            Dim inQuotes As Boolean = False
            Dim i As Integer = 0

            ' Keeps reading until an unquoted semicolon or the end of the string.
            While (i < configurationString.Length AndAlso ((configurationString(i) <> ";"c) OrElse inQuotes))
                If (configurationString(i) = """"c) Then
                    ' has to handle quotes
                    If (inQuotes) Then
                        If (i < configurationString.Length - 1) AndAlso (configurationString(i + 1) = """"c) Then
                            ' doubled doublequotes
                            i += 1
                        Else
                            ' single double quote ends quoted sequence.
                            inQuotes = False
                            i += 1
                            ' A closing quote that is followed by anything other than a semicolon,
                            ' and is not at the end, makes the segment invalid, and the method
                            ' returns an empty string.
                            If (i < configurationString.Length - 1 AndAlso configurationString(i) <> ";"c) Then
                                Return [String].Empty
                            End If
                            Continue While
                        End If
                    Else
                        ' A quote opens a quoted segment only at the first character; anywhere
                        ' else it is copied as an ordinary character.
                        If (i = 0) Then
                            inQuotes = True
                            i += 1
                            Continue While
                        End If
                    End If
                End If

                str.Append(configurationString(i))
                i += 1
            End While

            ' When the semicolon is the last character it is not skipped and stays in the string,
            ' so the following calls return empty segments.
            If (i < configurationString.Length - 1) Then
                ' skip ; delimiter, unless we reached end of string
                i += 1
            End If

            ' remove first part of sqlConnectionString.
            configurationString = configurationString.Remove(0, i)

            Return str.ToString()
        End Function

        ''' <summary>
        ''' Loads a configuration file with a DTSConfiguration root and applies every secure value
        ''' it lists. Returns how many were applied. Per-property failures are collected and
        ''' reported in one warning, whatever ContinueOnFailure is set to.
        ''' </summary>
        Private Function SetObjectValuesFromXmlFile(ByVal filepath As String) As Integer
            ' Failures are keyed by package path, so a repeated failure on the same path keeps
            ' only the last message.
            Dim failDictionary As New Dictionary(Of Object, String)

            Dim total As Integer

            Dim sPath As String = ""
            Try

                Dim configDoc As XmlDocument = New XmlDocument()
                configDoc.XmlResolver = Nothing
                configDoc.Load(filepath)

                ' If the DTSConfiguration root is missing, SelectSingleNode returns Nothing and
                ' the call throws. The outer handler records this under the current sPath and the
                ' total stays 0.
                Dim configurationList As Hashtable = ReadConfigurationItems(configDoc.SelectSingleNode("DTSConfiguration").SelectNodes("Configuration"))

                For Each key As String In configurationList.Keys
                    Dim itemList As ArrayList = TryCast(configurationList(key), ArrayList)


                    For Each item As ConfigurationItem In itemList
                        Try
                            If (item.IsValid) Then
                                ' try to get object by path aka package.connections["somename"]
                                sPath = item.Path
                                ' item.Value turns Boolean text into "True" or "False", and
                                ' unparseable Boolean text into an empty string. A value without
                                ' the secure tags returns False and is left for normal SSIS
                                ' configuration.
                                If (SetObjectValueFromPackagePath(sPath, item.Value)) Then
                                    total += 1
                                End If
                            End If
                        Catch ex As Exception
                            failDictionary(sPath) = "Failed to configure property: " & sPath & ". Error: " & ex.Message
                        End Try
                    Next
                Next

            Catch ex As Exception
                failDictionary(sPath) = "Failed to configure property: Error: " & ex.Message
            End Try

            If failDictionary.Count > 0 Then
                Dim sbFails As StringBuilder = New StringBuilder(failDictionary.Count * 100)

                Dim sFailKey As String

                For Each sFailKey In failDictionary.Keys

                    If sbFails.Length > 0 Then
                        sbFails.Append(vbCrLf)
                    End If

                    ' Each line reads "path: message". Because the message already names the path,
                    ' per-property failures show the path twice.
                    sbFails.AppendFormat("{0}: {1}", sFailKey, failDictionary.Item(sFailKey))

                Next

                _mEvents.FireWarning(0, "", "Error occured while applying one or more secure configurations (see below):" & vbCrLf & sbFails.ToString, "", 0)
            End If

            Return total


        End Function

        ''' <summary>
        ''' Reads the configuration rows whose value carries the secure tags and applies each one.
        ''' Returns how many were applied. Row failures become one combined warning instead of
        ''' stopping the loop.
        ''' </summary>
        Private Function SetObjectValuesFromSqlTable(ByVal connectionManager As ConnectionManager, ByVal tableName As String, ByVal filter As String, ByVal bContinueOnFailure As Boolean) As Integer


            Dim iTotal As Integer

            Dim failDictionary As New Dictionary(Of Object, String)

            Try
                ' Only rows whose ConfiguredValue contains header start followed later by value
                ' end are read. Single quotes in the filter are doubled, so O'Brien becomes
                ' 'O''Brien'. The table name is inserted as given.
                Dim sSQL As String = String.Format("SELECT ConfiguredValue, PackagePath, ConfiguredValueType FROM {0} WHERE ConfigurationFilter = '{1}' And ConfiguredValue LIKE '%" & ENC_HDRSTR & "%" & ENC_VALEND & "%'", tableName, filter.Replace("'", "''"))

                Dim dtConfiguration As DataTable = ExecuteSqlStatement(connectionManager, sSQL, True)
                If (dtConfiguration.Rows.Count = 0) Then
                    Return 0
                End If

                Dim row As DataRow

                For Each row In dtConfiguration.Rows
                    ' row(1) is PackagePath and row(0) is ConfiguredValue, so these indexes depend
                    ' on the column order of the SELECT above.
                    Dim path As String = row(1).ToString()
                    ' Each row has its own handler, so one failing path is recorded and the
                    ' remaining rows are still applied.
                    Try


                        If (SetObjectValueFromPackagePath(path, row(0).ToString())) Then
                            iTotal += 1
                        End If
                    Catch ex As Exception
                        failDictionary(path) = "Failed to configure property: " & path & ". Error: " & ex.Message
                    End Try
                Next
            Catch ex As Exception
                Throw ex
            End Try


            If failDictionary.Count > 0 Then
                Dim sbFails As StringBuilder = New StringBuilder(failDictionary.Count * 100)

                Dim sFailKey As String

                For Each sFailKey In failDictionary.Keys

                    If sbFails.Length > 0 Then
                        sbFails.Append(vbCrLf)
                    End If

                    sbFails.AppendFormat("{0}: {1}", sFailKey, failDictionary.Item(sFailKey))

                Next

                _mEvents.FireWarning(0, "", "Error occured while applying one or more secure configurations (see below):" & vbCrLf & sbFails.ToString, "", 0)
            End If


            Return iTotal
        End Function

        ''' <summary>
        ''' Values must match the numbers carried in the typ attribute of the configuration list
        ''' XML, because DecodeConfigInfo converts that attribute straight to this enum.
        ''' </summary>
        Private Enum enumDTSConfigurationType
            ConfigFile = 1
            EnvVariable = 2
            IConfigFile = 5
            IIniFile = 10
            IniFile = 8
            IParentVariable = 4
            IRegEntry = 6
            ISqlServer = 9
            ParentVariable = 0
            RegEntry = 3
            SqlServer = 7
        End Enum

        ''' <summary>
        ''' One Configuration entry from a configuration file: its package path, resolved value type
        ''' and the XML node holding the configured value.
        ''' </summary>
        Private Class ConfigurationItem
            Public IsValid As Boolean = True

            Public Path As String = String.Empty

            Public Type As System.Type

            Public ValueNode As XmlNode

            Public Sub New(ByVal sPath As String, ByVal sType As String, ByVal oValueNode As XmlNode)
                Path = sPath
                Type = GetTypeFromName(sType)
                ValueNode = oValueNode
                IsValid = True
            End Sub

            ''' <summary>
            ''' "Empty" maps to Object. Any other name gets a "System." prefix and is resolved
            ''' case-insensitively, throwing when it is not found. For example, "boolean" becomes
            ''' System.Boolean. The check for "Empty" is case-sensitive, so "empty" goes through
            ''' GetType and throws.
            ''' </summary>
            Private Function GetTypeFromName(ByVal typeName As String) As System.Type
                typeName = typeName.Trim()
                If (String.Compare(typeName, "Empty") = 0) Then
                    Return GetType(Object)
                End If

                Return System.Type.GetType("System." & typeName, True, True)

            End Function

            Public Property Value() As String
                Get

                    ' Non-Boolean values are returned exactly as written. Boolean text is
                    ' normalized, so "true" becomes "True" and "yes" becomes an empty string.
                    If Me.Type IsNot GetType(Boolean) Then
                        Return Me.ValueNode.InnerText
                    End If

                    Dim flagValue As Boolean = False

                    If (Not Boolean.TryParse(Me.ValueNode.InnerText, flagValue)) Then
                        Return [String].Empty
                    End If

                    Return flagValue.ToString()

                End Get

                Set(ByVal value As String)
                    ' Writes into the in-memory XML node only.
                    Me.ValueNode.InnerText = value
                End Set
            End Property

        End Class

#End Region

#Region " Decrypt Methods "

        ''' <summary>
        ''' Applies one decrypted value to the object named by a package path. Returns True only
        ''' when something was set; it returns False for untagged values and for paths that are
        ''' neither variable nor connection paths. For example,
        ''' "\Package.Variables[User::Pwd].Properties[Value]" sets variable "User::Pwd".
        ''' </summary>
        Private Function SetObjectValueFromPackagePath(ByVal packagepath As String, ByVal value As String) As Boolean

            Dim sPath As String
            Dim sPackageObjectName As String

            ' The variable test comes first, so a path that contains both markers is treated as a
            ' variable.
            If (IsVariablePath(packagepath)) Then ' its variable property
                sPackageObjectName = GetConfigObjectNameFromPath(packagepath, "Variable")
                sPath = GetConfigPropertyNameFromPath(packagepath)
                'Override the variable value
                ' Return if not secure value
                If (Not IsSecureValue(value, sPath)) Then
                    Return False
                End If

                ' Only the Value property of a variable can be set. Any other property throws, and
                ' the caller records that as a failure.
                If (sPath.ToUpper() = "VALUE") Then
                    SharedMethods.SetVariable(_mVariables, sPackageObjectName, GetDValue(value, sPath))
                Else
                    Throw New Exception("variable property [" & sPath & "] is invalid for secure configuration.")
                End If

            ElseIf (IsConnectionPath(packagepath)) Then 'Its connection property
                sPackageObjectName = GetConfigObjectNameFromPath(packagepath, "Connection")

                sPath = GetConfigPropertyNameFromPath(packagepath)
                ' Return if not secure value
                If (Not IsSecureValue(value, sPath)) Then
                    Return False
                End If

                ' Sets the named property of the connection manager found by name, for example
                ' ConnectionString or Password, to the decrypted value.
                Dim connMgr As ConnectionManager = _mConnections(sPackageObjectName)
                connMgr.Properties(sPath).SetValue(connMgr, GetDValue(value, sPath))
            Else
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' A ConnectionString value that does not start with the header is treated as a full
        ''' connection string whose password part alone is encrypted. Any other value is trimmed of
        ''' spaces and surrounding double quotes and decrypted as one tagged value.
        ''' </summary>
        Private Function DecryptWithHeader(ByVal sData As String, ByVal sPropName As String, ByVal iEncryptMethod As enumEncryptionMethod) As String

            If sPropName.ToUpper = "CONNECTIONSTRING" AndAlso Not sData.Trim.StartsWith(ENC_HDRSTR) Then
                Return ConnectionString_Action(enumEncryptAction.Decrypt, sData)
            Else
                Dim sResult As String = GetValue_WithOutHeaderTrailer(sData.Trim.Trim(""""))

                sResult = DecryptData(sResult, iEncryptMethod)
                Return sResult
            End If

        End Function

#Region " Connection String Functions "

        ''' <summary>
        ''' Splits the connection string on semicolons, decrypts the value of each part whose text
        ''' contains PASSWORD or PWD, and rebuilds the string. For example, "Data
        ''' Source=S;Password=#0f01#SGk=#2#;" becomes "Data Source=S;Password=Hi;". Empty parts are
        ''' dropped.
        ''' </summary>
        Private Function ConnectionString_Action(ByVal action As enumEncryptAction, ByVal sData As String) As String

            Dim sParts() As String = sData.Split(";")
            Dim sDecrypt As String = ""

            Dim bConnStrEndsWithDelimiter As Boolean = False
            If sData.Trim.EndsWith(";") Then bConnStrEndsWithDelimiter = True

            Dim bPasswordPropFound As Boolean = False
            For Each part As String In sParts

                If part.Trim <> "" Then

                    ' A matching part must carry the secure tags; otherwise ParseEncryptMethod
                    ' throws.
                    If part.ToUpper.Contains("PASSWORD") OrElse part.ToUpper.Contains("PWD") Then

                        If part.IndexOf("=") > 0 Then

                            ' Splitting into at most two pieces keeps any "=" padding of a Base64
                            ' payload inside the value.
                            Dim sSubParts() As String = part.Split("=".ToCharArray, 2)

                            If sSubParts.Length > 1 Then

                                Dim sKey As String = sSubParts(0)
                                Dim sValue As String = sSubParts(1)
                                Dim iEncryptMethod As enumEncryptionMethod = ParseEncryptMethod(sValue)
                                If action = enumEncryptAction.Encrypt Then
                                    Throw New Exception("Not implemented")
                                Else
                                    Dim sResult As String = GetValue_WithOutHeaderTrailer(sValue.Trim.Trim(""""))

                                    sResult = DecryptData(sResult, iEncryptMethod)

                                    part = sKey & "=" & sResult
                                    bPasswordPropFound = True
                                End If
                            End If
                        End If
                    End If
                    sDecrypt &= part & ";"

                End If

            Next

            ' A trailing semicolon survives only if the input had one. Trim removes every leading
            ' and trailing semicolon.
            If bConnStrEndsWithDelimiter = False Then
                sDecrypt = sDecrypt.Trim(";")
            End If

            ' Without a decrypted password part, the input is returned untouched, including its
            ' original spacing and empty parts.
            If bPasswordPropFound = True Then
                Return sDecrypt
            Else
                Return sData
            End If

        End Function
#End Region

        ''' <summary>
        ''' Tracing "#0f01#SGk=#2#": removing the header start gives "f01#SGk=#2#", cutting through
        ''' the first header end gives "SGk=#2#", and cutting at value end gives "SGk=". Callers
        ''' rely on IsSecureValue having found all three tags.
        ''' </summary>
        Private Function GetValue_WithOutHeaderTrailer(ByVal sData As String) As String

            sData = sData.Remove(0, ENC_HDRSTR.Length) 'Remove Hdr String
            sData = sData.Remove(0, sData.IndexOf(ENC_HDREND) + ENC_HDREND.Length) 'Remove Hdr End
            sData = sData.Remove(sData.IndexOf(ENC_VALEND)) 'Remove value end
            Return sData
        End Function

        ''' <summary>
        ''' Looks for header start immediately followed by a method code anywhere in the value,
        ''' testing Base64 first. An unknown code throws.
        ''' </summary>
        Private Function ParseEncryptMethod(ByVal val As String) As enumEncryptionMethod

            If val.Contains(ENC_HDRSTR & ENC_BASE64) Then
                Return enumEncryptionMethod.Base64
            ElseIf val.Contains(ENC_HDRSTR & ENC_DEFAULTKEY) Then
                Return enumEncryptionMethod.EncryptWithDefaultKey
            ElseIf val.Contains(ENC_HDRSTR & ENC_USERKEY) Then
                Return enumEncryptionMethod.EncryptWithUserKey
            End If
            Throw New Exception("Not implemented")

        End Function

        ''' <summary>
        ''' Values tagged for the default key and for a user key both decrypt with _mUserKeyValue,
        ''' so the KeySource setting in Execute decides the key, not the tag.
        ''' </summary>
        Private Function DecryptData(ByVal sData As String, ByVal method As enumEncryptionMethod) As String

            If method = enumEncryptionMethod.Base64 Then
                Return DecodeBase64(sData)
            ElseIf method = enumEncryptionMethod.EncryptWithDefaultKey OrElse method = enumEncryptionMethod.EncryptWithUserKey Then
                Return DecryptWithKey(sData, _mUserKeyValue)
            End If
            Throw New Exception("Not implemented")

        End Function

        ''' <summary>
        ''' Decrypts base64 AES-128 CBC ciphertext with the Crypt2 component. The secret key is
        ''' derived from the key text by GenEncodedSecretKey, so the encrypting side must derive its
        ''' key from the same text in the same way.
        ''' </summary>
        Private Function DecryptWithKey(ByVal sData As String, ByVal keyValue As String) As String

            Dim crypt As New Chilkat.Crypt2
            crypt.UnlockComponent("<CHILKAT-UNLOCK-CODE>")

            crypt.CryptAlgorithm = "aes"
            crypt.CipherMode = "cbc"
            crypt.KeyLength = 128
            Dim stringKey As String = crypt.GenEncodedSecretKey(keyValue, "hex")

            crypt.SetEncodedKey(stringKey, "hex")
            ' Makes DecryptStringENC read its input as base64 text.
            crypt.EncodingMode = "base64"
            Return crypt.DecryptStringENC(sData)

        End Function

        ''' <summary>
        ''' Decodes Base64 and reads the bytes as UTF-8. Invalid Base64 throws a FormatException,
        ''' which the callers' handlers deal with.
        ''' </summary>
        Private Function DecodeBase64(ByVal input As String) As String
            Dim Binary() As Byte
            Binary = System.Convert.FromBase64String(input)

            Dim textEncoding As Encoding = Encoding.UTF8
            Return textEncoding.GetString(Binary)

        End Function

        ''' <summary>
        ''' For ConnectionString, the three tags may appear anywhere, because only the password part
        ''' is wrapped. For any other property, the whole value must start with header start and end
        ''' with value end, with no surrounding spaces. "Data Source=S;Password=#0f01#SGk=#2#"
        ''' passes only as a ConnectionString.
        ''' </summary>
        Private Function IsSecureValue(ByVal val As String, ByVal sPropName As String) As Boolean

            If Not String.IsNullOrEmpty(val) AndAlso val.Contains(ENC_HDREND) Then
                If sPropName.ToUpper = "CONNECTIONSTRING" Then
                    If val.Contains(ENC_HDRSTR) AndAlso val.Contains(ENC_VALEND) AndAlso val.Contains(ENC_HDREND) Then
                        Return True
                    End If
                Else
                    If val.StartsWith(ENC_HDRSTR) AndAlso val.EndsWith(ENC_VALEND) AndAlso val.Contains(ENC_HDREND) Then
                        Return True
                    End If
                End If

            End If
            Return False
        End Function

        ''' <summary>
        ''' Values without the secure tags are returned unchanged, so calling this on plain text is
        ''' harmless.
        ''' </summary>
        Private Function GetDValue(ByVal sData As String, ByVal sPropName As String) As String

            If IsSecureValue(sData, sPropName) Then
                Dim iEncryptMethod As enumEncryptionMethod = ParseEncryptMethod(sData)
                Return DecryptWithHeader(sData, sPropName, iEncryptMethod)
            End If
            Return sData
        End Function


        Private Enum enumEncryptionMethod
            Base64
            EncryptWithDefaultKey
            EncryptWithUserKey
        End Enum

        Private Enum enumEncryptAction
            Encrypt
            Decrypt
        End Enum

        ''' <summary>
        ''' Values are persisted with the task, so the numbers must stay stable. Connection and
        ''' EnvironmentVariable have no handling in Execute.
        ''' </summary>
        Public Enum KeySourceEnum
            DefaultKey = 1
            DirectInput = 2
            Variable = 3
            Connection = 4
            EnvironmentVariable = 5
        End Enum

#End Region


#Region " Methods for Retriving Variable, Connection, Path "


        ''' <summary>
        ''' The marker must appear after the first character, as in "\Package.Variables[...]"; a
        ''' path that starts with the marker is not matched.
        ''' </summary>
        Private Function IsVariablePath(ByVal path As String) As Boolean

            If path.IndexOf(".Variables[") > 0 Then
                Return True
            End If
            Return False

        End Function

        Private Function IsConnectionPath(ByVal path As String) As Boolean

            If path.IndexOf(".Connections[") > 0 Then
                Return True
            End If
            Return False

        End Function

        ''' <summary>
        ''' Returns the text between ".Properties[" and the next "]". For example,
        ''' "...Properties[Password]" gives "Password".
        ''' </summary>
        Private Function GetConfigPropertyNameFromPath(ByVal sConfigPropertyPath As String) As String

            If String.IsNullOrEmpty(sConfigPropertyPath) Then
                Return ""
            End If

            Dim path As String = sConfigPropertyPath

            Dim iStartIndex As Integer = path.IndexOf(".Properties[") + ".Properties[".Length
            Dim iEndIndex As Integer = path.IndexOf("]", iStartIndex)

            Return path.Substring(iStartIndex, iEndIndex - iStartIndex)

        End Function

        ''' <summary>
        ''' Removes the "\Package.Variables[" or "\Package.Connections[" prefix by length alone, so
        ''' the path must begin with exactly that prefix. It then returns the text up to the next
        ''' "]".
        ''' </summary>
        Private Function GetConfigObjectNameFromPath(ByVal sConfigPropertyPath As String, ByVal sType As String) As String

            If String.IsNullOrEmpty(sConfigPropertyPath) Then
                Return ""
            End If

            Dim path As String = sConfigPropertyPath

            If sType.ToUpper = "CONNECTION" Then
                path = path.Remove(0, "\Package.Connections[".Length)
            ElseIf sType.ToUpper = "VARIABLE" Then
                path = path.Remove(0, "\Package.Variables[".Length)
            Else
                Throw New Exception("Type [" & sType & "] not implemented for secure config")
            End If
            Dim startIndex As Integer = 0
            Dim endIndex As Integer = path.IndexOf("]", startIndex)

            Return path.Substring(startIndex, endIndex - startIndex)

        End Function


#End Region

#Region " SQL Statement Functions "


        ''' <summary>
        ''' Runs a statement on a connection opened from the connection manager. Returns the rows
        ''' when getTable is True and Nothing otherwise. It also returns Nothing for a missing
        ''' manager, an empty connection string or no connection.
        ''' </summary>
        Private Function ExecuteSqlStatement(ByVal connObj As ConnectionManager, ByVal sqlStatement As String, ByVal getTable As Boolean) As DataTable
            Dim ssisConnnectionManager As ConnectionManager = connObj

            If Not ssisConnnectionManager Is Nothing Then

                If ssisConnnectionManager.ConnectionString = [String].Empty Then
                    Return Nothing
                End If

                Dim dbConnection As IDbConnection = GetActiveConnection(ssisConnnectionManager, Nothing)

                If Not dbConnection Is Nothing Then


                    Try

                        Using dbCmd As System.Data.IDbCommand = dbConnection.CreateCommand()
                            dbCmd.CommandText = sqlStatement
                            If getTable Then
                                Dim dt As New Data.DataTable
                                ' DataTable.Load reads every row before the Finally block closes
                                ' the connection.
                                dt.Load(dbCmd.ExecuteReader)
                                Return dt
                            Else
                                dbCmd.ExecuteNonQuery()
                            End If
                        End Using

                    Finally

                        ' The acquired connection is closed and disposed on every exit, including
                        ' after an exception.
                        If Not dbConnection Is Nothing Then
                            dbConnection.Close()
                            dbConnection.Dispose()
                        End If

                    End Try

                End If

            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Forwards to AquireDBConnection; the service provider argument is not used.
        ''' </summary>
        Private Function GetActiveConnection(ByVal conn As Object, ByVal serviceProvider As IServiceProvider) As IDbConnection
            Return AquireDBConnection(DirectCast(conn, ConnectionManager))

        End Function

        ''' <summary>
        ''' Connection managers whose creation name contains ADO.NET are acquired as SqlConnection
        ''' objects. OLEDB managers supply an OleDbConnection through the inner object's
        ''' GetConnectionForSchema. Any other type throws.
        ''' </summary>
        Private Function AquireDBConnection(ByVal ssisConnMgr As ConnectionManager) As IDbConnection

            Dim connMgr As ConnectionManager = ssisConnMgr

            Dim sConnType As String = ""

            If connMgr.CreationName.ToUpper.IndexOf("ADO.NET") >= 0 Then

                sConnType = "ADONET"

            ElseIf connMgr.CreationName.ToUpper = "OLEDB" Then

                sConnType = "OLEDB"

            End If

            ' get the ADO.Net or OLEDB connection
            If sConnType = "ADONET" Then

                Return DirectCast(connMgr.AcquireConnection(Nothing), SqlClient.SqlConnection)

            ElseIf sConnType = "OLEDB" Then
                Return CType(CType(connMgr.InnerObject, Microsoft.SqlServer.Dts.Runtime.Wrapper.IDTSConnectionManagerDatabaseParameters100).GetConnectionForSchema, OleDb.OleDbConnection)
            Else
                Throw New Exception("Invalid connection type. Supported connection types are OLEDB and ADO.NET")
            End If

        End Function


#End Region


#Region "Persistence of Task"
        ''' <summary>
        ''' Loading and saving of the task's properties is delegated entirely to PropertyPersister.
        ''' </summary>
        Public Overloads Sub LoadFromXML(ByVal node As System.Xml.XmlElement, ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements IDTSComponentPersist.LoadFromXML

            PropertyPersister.LoadFromXML(Me, node, infoEvents)
        End Sub

        Public Overloads Sub SaveToXML(ByVal doc As System.Xml.XmlDocument, ByVal infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements IDTSComponentPersist.SaveToXML

            PropertyPersister.SaveToXML(Me, doc)
        End Sub

#End Region

    End Class


End Namespace
