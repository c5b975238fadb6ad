Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Xml
Imports System.Xml.Serialization
Imports Microsoft.SqlServer
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports GarbeNix.TaskFactory
Imports ZENMEFEN.ExpressionEngine.Enums

Partial Public Class SharedMethods
    ''' <summary>
    ''' Matched case-insensitively as a substring of a connection manager's CreationName in
    ''' GetDataAdapter and GetCommandParameter. Any creation name containing "oledb" in any case
    ''' selects the OLE DB classes; every other name falls through to the SqlClient classes.
    ''' </summary>
    Private Const OLE_DB As String = "OleDb"

    ''' <summary>
    ''' Table and column names that LoadRepoValue and SaveRepoValue pass to SaveOrLoadTableValue.
    ''' The generated SQL places them inside square brackets (the value column only in the UPDATE
    ''' and INSERT statements), so the names must not contain a closing bracket.
    ''' </summary>
    Private Const SAVED_VALUES_TABLE As String = "SSISOpsSavedValues"
    Private Const SAVED_VALUES_KEY_COL As String = "Key"
    Private Const SAVED_VALUES_VALUE_COL As String = "Value"
    Private Const SAVED_VALUES_LAST_SAVED_ON_COL As String = "LastSavedOn"

    ''' <summary>
    ''' Read once, when the class is first used, from the process's default ANSI encoding.
    ''' GetDefaultCodePage hands back this cached number, so later changes to the system locale are
    ''' not seen within the same process.
    ''' </summary>
    Private Shared defaultCodePage As Integer = System.Text.Encoding.Default.CodePage

    ''' <summary>
    ''' A fixed answer that does not depend on the installed runtime. Any code that branches on the
    ''' SQL version always takes the SQL2017 path.
    ''' </summary>
    Public Shared ReadOnly Property SSISVersion As enumSQLVersion
        Get
            Return enumSQLVersion.SQL2017
        End Get
    End Property

    ''' <summary>
    ''' Prefers the package-level Connections collection when it has at least one entry; otherwise
    ''' it resolves each runtime connection declared on the component. When both arguments are
    ''' Nothing or the collection is empty and there is no metadata, an empty list is returned,
    ''' never Nothing.
    ''' </summary>
    Public Shared Function GetConnectionList(mConnections As Connections, mComponentMeta As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100) As List(Of Microsoft.SqlServer.Dts.Runtime.ConnectionManager)
        Dim mConnList As New List(Of Microsoft.SqlServer.Dts.Runtime.ConnectionManager)
        If mConnections IsNot Nothing AndAlso mConnections.Count > 0 Then
            For Each con As ConnectionManager In mConnections
                mConnList.Add(con)
            Next
        ElseIf mComponentMeta IsNot Nothing Then
            For Each connection As IDTSRuntimeConnection100 In mComponentMeta.RuntimeConnectionCollection
                ' The name comes from the same RuntimeConnectionCollection being iterated, so the
                ' lookup in GetConnectionManagerFromRuntimeConnection finds it instead of reaching
                ' its "No runtime connection" exception.
                Dim cm As DTS.Runtime.ConnectionManager = GetConnectionManagerFromRuntimeConnection(connection.Name, mComponentMeta)
                If cm IsNot Nothing Then
                    mConnList.Add(cm)
                End If
            Next
        End If
        Return mConnList
    End Function

    ''' <summary>
    ''' The name is typed As Object and handed straight to the collection indexer, so callers may
    ''' pass whatever that indexer accepts. A lookup that returns Nothing raises a plain Exception
    ''' instead of returning Nothing, which callers such as GetConnectionList rely on.
    ''' </summary>
    Public Shared Function GetConnectionManagerFromRuntimeConnection(runtimeConnectionName As Object,
                                                                     metaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100) As Microsoft.SqlServer.Dts.Runtime.ConnectionManager
        If metaData.RuntimeConnectionCollection(runtimeConnectionName) IsNot Nothing Then
            ' DtsConvert.GetWrapper turns the native connection manager interface held by the
            ' runtime connection into the managed ConnectionManager that the rest of this class
            ' works with.
            Return Microsoft.SqlServer.Dts.Runtime.DtsConvert.GetWrapper(metaData.RuntimeConnectionCollection(runtimeConnectionName).ConnectionManager)
        Else
            Throw New Exception("No runtime connection was found")
        End If
    End Function

    ''' <summary>
    ''' Binds a managed connection manager to a named runtime connection, the reverse of
    ''' GetConnectionManagerFromRuntimeConnection. A Nothing manager is ignored, so the runtime
    ''' connection keeps whatever binding it already had.
    ''' </summary>
    Public Shared Sub SaveConnectionManager(manager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager,
                                    nameOfRuntimeConnection As Object,
                                    metaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100)

        If manager IsNot Nothing Then
            ' Both the interface and the ID are written. The designer persists the ID, so setting
            ' only the interface would leave the binding unsaved in the package.
            metaData.RuntimeConnectionCollection(nameOfRuntimeConnection).ConnectionManager = DtsConvert.GetExtendedInterface(manager)
            metaData.RuntimeConnectionCollection(nameOfRuntimeConnection).ConnectionManagerID = manager.ID
        End If
    End Sub

    ''' <summary>
    ''' Searches only the first input (index 0), so the component must have at least one input. The
    ''' name match is exact and case-sensitive, unlike GetVirtualInputColumnByName. The first match
    ''' is returned, and Nothing is returned when no column matches.
    ''' </summary>
    Public Shared Function FindUpstreamVirtualInputColumnByName(ComponentMetaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100, colName As String) As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSVirtualInputColumn100

        Dim upStreamVirtualInputColumns As DTS.Pipeline.Wrapper.IDTSVirtualInput100 = ComponentMetaData.InputCollection(0).GetVirtualInput()
        For Each vic As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSVirtualInputColumn100 In upStreamVirtualInputColumns.VirtualInputColumnCollection
            If vic.Name = colName Then
                Return vic
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Forwards to CreateCustomPropertyInCollection on the component's own property collection.
    ''' ContainsID cannot be set through this entry point, so it stays False. An existing property
    ''' of the same name is returned unchanged.
    ''' </summary>
    Public Shared Function CreateCustomProperty(ByRef ComponentMetaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100,
                                                customPropertyName As String,
                                                description As String,
                                                Optional ByVal defaultValue As Object = "",
                                                Optional ByVal typeconverter As String = "",
                                                Optional ByVal showinexpressionlist As Boolean = True) As IDTSCustomProperty100

        Return CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, customPropertyName, description, defaultValue, typeconverter, showinexpressionlist)

    End Function

    ''' <summary>
    ''' A linear, case-sensitive search by exact name over the collection. It returns the first
    ''' property that matches, or Nothing when none does. CreateCustomPropertyInCollection relies on
    ''' this result to decide between reusing a property and adding one.
    ''' </summary>
    Public Shared Function GetCustomPropertyInCollection(ByRef CustomPropertyCollection As DTS.Pipeline.Wrapper.IDTSCustomPropertyCollection100,
                                                customPropertyName As String) As IDTSCustomProperty100

        Dim lst As List(Of IDTSCustomProperty100) = CustomPropertyCollection.OfType(Of IDTSCustomProperty100)().ToList()
        For Each customProperty As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomProperty100 In CustomPropertyCollection
            If customProperty.Name = customPropertyName Then
                Return customProperty
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Get value of custom property, return default if not found
    ''' </summary>
    ''' <param name="CustomPropertyCollection">The property collection.</param>
    ''' <param name="customPropertyName">Name of the property.</param>
    ''' <param name="defaultValueIfNotFound">The default value if not found.</param>
    ''' <returns>Value of property, or default if not found.</returns>
    Public Shared Function GetCustomPropertyValueInCollection(ByRef CustomPropertyCollection As DTS.Pipeline.Wrapper.IDTSCustomPropertyCollection100,
                                                             customPropertyName As String,
                                                             defaultValueIfNotFound As Object) As Object
        ' A case-sensitive, first-match search like GetCustomPropertyInCollection, but it returns
        ' the property's Value. Because of that, a property that exists with a Nothing value
        ' cannot be told apart from a missing property whose default happens to be Nothing.
        For Each customProperty As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomProperty100 In CustomPropertyCollection
            If customProperty.Name = customPropertyName Then
                Return customProperty.Value
            End If
        Next
        Return defaultValueIfNotFound
    End Function

    Public Shared Function CreateCustomPropertyInCollection(ByRef CustomPropertyCollection As DTS.Pipeline.Wrapper.IDTSCustomPropertyCollection100,
                                                            customPropertyName As String,
                                                            description As String,
                                                            Optional ByVal defaultValue As Object = "",
                                                             Optional ByVal typeconverter As String = "",
                                                             Optional ByVal showinexpressionlist As Boolean = True,
                                                             Optional ByVal ContainsID As Boolean = False) As IDTSCustomProperty100

        ' Makes the method idempotent. When the name already exists, the description, default
        ' value, type converter, expression flag and ContainsID passed in are all ignored, and the
        ' existing property is returned as it is.
        Dim customProperty As IDTSCustomProperty100 = GetCustomPropertyInCollection(CustomPropertyCollection, customPropertyName)
        If customProperty IsNot Nothing Then
            Return customProperty
        End If

        ' Add it.
        customProperty = CustomPropertyCollection.[New]()
        customProperty.Name = customPropertyName

        'US 9798 : Old Nuggets deployed/migrated doesnt show password value for Password property. To enable this, seting 'EncryptionRequired' property value to 'true'
        If customProperty.Name = "DataFlowNuggetPackagePassword" Then
            customProperty.EncryptionRequired = True
        End If
        customProperty.Description = description
        customProperty.Value = defaultValue
        ' An empty or Nothing converter name leaves the property's TypeConverter at its collection
        ' default instead of assigning an empty string.
        If Not String.IsNullOrEmpty(typeconverter) Then
            customProperty.TypeConverter = typeconverter
        End If

        ' CPET_NOTIFY lets the property be driven by an SSIS property expression. When
        ' showinexpressionlist is False, the property keeps the collection's default expression
        ' type.
        If showinexpressionlist Then
            'This is to make nuggets components parameterized
            customProperty.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
        End If
        customProperty.ContainsID = ContainsID

        Return customProperty

    End Function

    ''' <summary>
    ''' Compares names with String.Compare and ignoreCase True, so "CustomerID" matches
    ''' "customerid". The first match wins, and Nothing is returned when no column matches.
    ''' </summary>
    Public Shared Function GetExternalColumnByName(externalColumns As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSExternalMetadataColumnCollection100, columnName As String) As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSExternalMetadataColumn100
        For Each exColumn As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSExternalMetadataColumn100 In externalColumns
            If [String].Compare(exColumn.Name, columnName, True) = 0 Then
                Return exColumn
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Looks only at the first input's columns, using a case-insensitive match. The component must
    ''' have at least one input.
    ''' </summary>
    Public Shared Function GetInputColumnByName(componentMetaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100, columnName As String) As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100
        For Each column As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 In componentMetaData.InputCollection(0).InputColumnCollection
            If [String].Compare(column.Name, columnName, True) = 0 Then
                Return column
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Same case-insensitive, first-match search as the overload above, but over a column
    ''' collection the caller supplies.
    ''' </summary>
    Public Shared Function GetInputColumnByName(inputCollection As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumnCollection100, columnName As String) As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100
        For Each column As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 In inputCollection
            If [String].Compare(column.Name, columnName, True) = 0 Then
                Return column
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Will look for an input column by its ID.
    ''' </summary>
    ''' <param name="inputCollection">The IDTSInputColumnCollection100 inputCollection </param>
    ''' <param name="id">Int the ID we are looking for</param>
    ''' <returns>IDTSInputColumn100</returns>
    ''' <remarks>Added 5/9/2016</remarks>
    Public Shared Function GetInputColumnByLineageId(inputCollection As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumnCollection100, id As Integer) As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100
        ' Matches on each column's ID property. Nothing is returned when no column carries that
        ' ID.
        For Each column As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInputColumn100 In inputCollection
            If column.ID = id Then
                Return column
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Case-insensitive match on the virtual column name, returning the first hit or Nothing.
    ''' </summary>
    Public Shared Function GetVirtualInputColumnByName(inputCollection As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSVirtualInputColumnCollection100, columnName As String) As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSVirtualInputColumn100
        For Each column As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSVirtualInputColumn100 In inputCollection
            If [String].Compare(column.Name, columnName, True) = 0 Then
                Return column
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Matches on the virtual column's ID property, returning the first hit or Nothing.
    ''' </summary>
    Public Shared Function GetVirtualInputColumnByLineageId(inputCollection As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSVirtualInputColumnCollection100, id As Integer) As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSVirtualInputColumn100
        For Each column As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSVirtualInputColumn100 In inputCollection
            If column.ID = id Then
                Return column
            End If
        Next
        Return Nothing
    End Function

    <CLSCompliant(False)> _
    Public Shared Sub PostError(componentMetaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100, message As String)
        Dim cancel As Boolean
        componentMetaData.FireError(0, componentMetaData.Name, message, "", 0, cancel)
    End Sub

    <CLSCompliant(False)> _
    Public Shared Sub PostError(componentMetaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100, message As String, ByRef cancel As Boolean)
        componentMetaData.FireError(0, componentMetaData.Name, message, "", 0, cancel)
    End Sub

    <CLSCompliant(False)> _
    Public Shared Sub PreventDeleteInput(componentMetaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100)
        PostError(componentMetaData, "Component does not support deleting inputs")
        Throw New Microsoft.SqlServer.Dts.Pipeline.PipelineComponentHResultException(-1071611888)
    End Sub

    <CLSCompliant(False)> _
    Public Shared Sub PreventDeleteOutput(componentMetaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100)
        PostError(componentMetaData, "Component does not support deleting outputs")
        Throw New Microsoft.SqlServer.Dts.Pipeline.PipelineComponentHResultException(-1071611887)
    End Sub

    <CLSCompliant(False)> _
    Public Shared Sub PreventDeleteOutputColumn(componentMetaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100)
        PostError(componentMetaData, "Component does not support deleting output columns")
        Throw New Microsoft.SqlServer.Dts.Pipeline.PipelineComponentHResultException(-1071611887)
    End Sub

    <CLSCompliant(False)> _
    Public Shared Function PreventInsertExternalMetadataColumnAt(componentMetaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100) As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSExternalMetadataColumn100
        PostError(componentMetaData, "No modifications to external metadata are permitted.")
        Throw New Microsoft.SqlServer.Dts.Pipeline.PipelineComponentHResultException(-1071611879)
    End Function

    <CLSCompliant(False)> _
    Public Shared Function PreventInsertInput(componentMetaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100) As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSInput100
        PostError(componentMetaData, "Component does not allow input insertion")
        Throw New Microsoft.SqlServer.Dts.Pipeline.PipelineComponentHResultException(-1071611890)
    End Function

    <CLSCompliant(False)> _
    Public Shared Function PreventInsertOutput(componentMetaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100) As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutput100
        PostError(componentMetaData, "Component does not allow ouput insertion")
        Throw New Microsoft.SqlServer.Dts.Pipeline.PipelineComponentHResultException(-1071611889)
    End Function

    <CLSCompliant(False)> _
    Public Shared Function PreventInsertOutputColumnAt(componentMetaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100) As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSOutputColumn100
        PostError(componentMetaData, "Component does not support output column insertions")
        Throw New Microsoft.SqlServer.Dts.Pipeline.PipelineComponentHResultException(-1071611879)
    End Function

    <CLSCompliant(False)> _
    Public Shared Sub PreventOnDeletingInputColumn(componentMetaData As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSComponentMetaData100)
        PostError(componentMetaData, "Component does not support deletion of input columns")
        Throw New PipelineComponentHResultException(-1071611887)
    End Sub

    ''' <summary>
    ''' The cast must match the connection type. An OLE DB manager paired with a command that is not
    ''' an OleDbCommand, or any other manager paired with a non-SqlCommand, fails with
    ''' InvalidCastException.
    ''' </summary>
    Public Shared Function GetDataAdapter(cm As ConnectionManager, cmd As DbCommand) As DbDataAdapter
        If cm.CreationName.ToUpper().Contains(OLE_DB.ToUpper()) Then
            Return New OleDbDataAdapter(DirectCast(cmd, OleDbCommand))
        Else
            Return New SqlClient.SqlDataAdapter(DirectCast(cmd, SqlClient.SqlCommand))
        End If
    End Function

    Public Shared Function IsRunningInDesignMode() As Boolean
        ' The "DTSDEBUGHOST" and "DEVENV" cases have empty bodies, so they fall through to the
        ' final Return True. In the Else branch, a name containing either of the two workbench or
        ' unit-test fragments also gives True, and otherwise the result depends on
        ' "SSISUNITTESTRUNNER". For example, a process named DTEXEC matches none of these and
        ' returns False.
        Select Case Process.GetCurrentProcess.ProcessName.ToUpper()
            Case "DTSDEBUGHOST"
            Case "DEVENV"
            Case Else
                If Not Process.GetCurrentProcess.ProcessName.ToUpper().Contains("GARBENIX.WORKBENCH") Then
                    If Not Process.GetCurrentProcess.ProcessName.ToUpper().Contains("GARBENIX.SSISUNIT") Then
                        Return Process.GetCurrentProcess.ProcessName.ToUpper().Contains("SSISUNITTESTRUNNER")
                    End If
                    Return True
                End If

                Return True
        End Select
        Return True
    End Function

    Public Shared Function IsNet45Installed() As Boolean
        ' Reads the 32-bit view of HKLM, whatever the bitness of the current process.
        ' Convert.ToInt32 turns a missing "Release" value (Nothing) into 0, so that case returns
        ' False.
        Using ndpKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32).OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full\")
            Return Convert.ToInt32(ndpKey.GetValue("Release")) > 0
        End Using
    End Function

    Public Shared Function IsValidEmailAddress(emailAddress As String, ByRef invalidAddress As String) As Boolean
        ' An empty or Nothing address returns False before invalidAddress is touched, so the ByRef
        ' argument keeps the caller's value.
        If [String].IsNullOrEmpty(emailAddress) Then
            'null does not throw an exception but returns false since it is considered valid for components but is just not enough info to know who to send it to.
            Return False
        End If

        ' return true if the string is formatted in an email address pattern
        Dim filter As New Regex("(([\w\s]+)<)?(([a-zA-Z0-9_\-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([a-zA-Z0-9\-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3}))([>]?)")
        If emailAddress.Contains(";") Then
            'This is a list of addresses with delimiters
            Dim addresses() As String = emailAddress.Split(";"c)
            For Each addr As String In addresses
                If Not (Trim(addr).Length = 0) Then
                    If Not (filter.IsMatch(Trim(addr))) Then
                        invalidAddress = addr
                        Return False
                    End If
                End If
            Next
            Return True
        End If
        ' For a single address, invalidAddress is set to the input even when the match succeeds,
        ' so callers should read it only after a False result.
        invalidAddress = emailAddress
        Return (filter.IsMatch(Trim(emailAddress)))

    End Function

    ''' <summary>Generates a Command object. 
    ''' </summary>
    ''' <param name="cm">A DTS ConnectionManager object. </param>
    ''' <param name="sql">The sql statement to be wrapped by the command object</param>
    ''' <param name="connection">The connection object.</param>
    ''' <param name="commandTimeout">Command timeout (seconds)</param>
    ''' <returns>DbCommand type: OleDbCommand or SqlClient.SqlCommand depending on the connection manager type.</returns>        
    Public Overloads Shared Function GetCommand(cm As ConnectionManager, sql As String, connection As DbConnection, Optional ByVal commandTimeout As Integer = 0) As DbCommand
        ' Forwards the manager's creation name to the overload below, where the command type is
        ' decided.
        Return GetCommand(cm.CreationName, sql, connection, commandTimeout)
    End Function

    ''' <summary>Generates a Command object. 
    ''' </summary>
    ''' <param name="creationName">The creation name of the connection manager</param>
    ''' <param name="sql">The sql statement to be wrapped by the command object</param>
    ''' <param name="connection">The connection object.</param>
    ''' <param name="commandTimeout">Command timeout (seconds)</param>
    ''' <returns>DbCommand type: OleDbCommand or SqlClient.SqlCommand depending on the connection manager type.</returns>       
    Public Overloads Shared Function GetCommand(creationName As String, sql As String, connection As DbConnection, Optional ByVal commandTimeout As Integer = 0) As DbCommand
        ' The command comes from the connection's own CreateCommand, so its provider type (OleDb
        ' or SqlClient) follows the DbConnection passed in, not the creation name. A timeout of 0
        ' means no limit in ADO.NET.
        Dim cmd As DbCommand = connection.CreateCommand()
        cmd.CommandText = sql
        cmd.CommandTimeout = commandTimeout
        Return cmd
    End Function

    Public Shared Function GetCommandParameter(cm As ConnectionManager, parameterName As String, sqlType As Integer, size As Integer) As DbParameter
        ' The same integer is cast to OleDbType or to SqlDbType depending on the provider, so
        ' callers must pass a value from the enum that matches the connection manager.
        If cm.CreationName.ToUpper().Contains(OLE_DB.ToUpper()) Then
            Return New OleDbParameter(parameterName, CType(sqlType, OleDbType), size)
        Else
            Return New SqlClient.SqlParameter(parameterName, CType(sqlType, System.Data.SqlDbType), size)
        End If
    End Function

    Public Shared Function GetCommandParameter(cm As ConnectionManager, parameterName As String, value As Object) As DbParameter
        ' The parameter type follows the same "OleDb" substring test on the creation name. The
        ' value is passed through without conversion.
        If cm.CreationName.ToUpper().Contains(OLE_DB.ToUpper()) Then
            Return New OleDbParameter(parameterName, value)
        Else
            Return New SqlClient.SqlParameter(parameterName, value)
        End If
    End Function

    Public Shared Sub SetValue(taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, name As String, value As Object)
        ' Writes a TaskHost property through its reflection-style property object. The name must
        ' exist in TaskHost.Properties.
        taskHost.Properties(name).SetValue(taskHost, value)
    End Sub

    Public Shared Function GetStringProperty(taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, name As String) As String
        ' Returns String.Empty for a missing property and for any failure while reading. A Nothing
        ' value also ends up as String.Empty, because its ToString raises an exception that the
        ' empty Catch swallows.
        Try
            If taskHost.Properties.Contains(name) Then
                Return taskHost.Properties(name).GetValue(taskHost).ToString()
            End If
        Catch
        End Try
        Return String.Empty
    End Function

    Public Shared Function GetDefaultCodePage() As Integer
        Return defaultCodePage
    End Function

    Public Shared Function GetComponentStringProperty(mMetaData As IDTSComponentMetaData100, name As String) As String
        ' Convert.ToString turns a Nothing value into an empty string. The property is looked up
        ' through the collection indexer, so the name must exist.
        Return Convert.ToString(mMetaData.CustomPropertyCollection(name).Value)
    End Function

    Public Shared Function GetComponentPropertyValueSafe(mMetaData As IDTSComponentMetaData100, name As String, Optional ByVal defaultValue As Object = Nothing) As Object
        ' The loop checks with an exact, case-sensitive comparison that the name exists before the
        ' indexer is used. A missing property therefore yields defaultValue instead of an indexer
        ' error.
        For Each prop As IDTSCustomProperty100 In mMetaData.CustomPropertyCollection
            If prop.Name = name Then
                Return mMetaData.CustomPropertyCollection(name).Value
            End If
        Next
        Return defaultValue
    End Function

    Public Shared Function GetComponentProperty(mMetaData As IDTSComponentMetaData100, name As String) As IDTSCustomProperty100
        Return mMetaData.CustomPropertyCollection(name)
    End Function

    Public Shared Function GetTaskPropertySafe(taskHost As Microsoft.SqlServer.Dts.Runtime.TaskHost, name As String) As Object
        ' Returns Nothing instead of failing when the TaskHost has no property with this name.
        If taskHost.Properties.Contains(name) Then
            Return taskHost.Properties(name).GetValue(taskHost)
        Else
            Return Nothing
        End If

    End Function

    Public Shared Function GetProperty(taskHost As TaskHost, name As String) As Object
        ' Reads the property directly, with no existence check. Compare GetTaskPropertySafe, which
        ' checks first.
        Return taskHost.Properties(name).GetValue(taskHost)
    End Function

    Public Shared Function GetVariableName(taskHost As TaskHost, name As String) As Object
        ' Reads the TaskHost property with the given name, exactly as GetProperty does. It does
        ' not look anything up in the variable collections.
        Return taskHost.Properties(name).GetValue(taskHost)
    End Function

    Public Shared Function GetBoolProperty(taskHost As TaskHost, name As String) As Boolean
        ' Convert.ToBoolean turns a Nothing property value into False and parses "True" or "False"
        ' strings. Other strings throw a FormatException.
        Return Convert.ToBoolean(GetProperty(taskHost, name))
    End Function

    ''' <summary>
    ''' Searches the message for placeholders and checks to make sure
    ''' variable exists with the name provided.  Returns messages if 
    ''' a variable name is not found in the variable collection or 
    ''' the variable is not spelled correctly.
    ''' </summary>
    ''' <param name="message"> Can be any string that can take a 
    ''' placeholder parameter. {{User::Flag}}, {{System::User}}
    ''' </param>
    ''' <param name="variables">The dts variable collection </param>
    ''' <returns>A message if variable </returns>
    Public Shared Function GetPlaceholdersValidationMessages(message As String, variables As Variables) As List(Of String)
        ' Produces one message for each distinct placeholder name that Variables.Contains does not
        ' find. For "Hi {{User::Nmae}}" with only User::Name defined, a single message naming
        ' User::Nmae is returned. The list is empty when every placeholder resolves.
        Dim validationMessage As New List(Of String)

        Dim hash As Hashtable = GetPlaceHolders(message)
        For Each placeHolder As DictionaryEntry In hash
            'Below logic searches for variable used in the placeholder in variable collection.  If not found adds a validation message
            If Not variables.Contains(placeHolder.Key) Then
                validationMessage.Add(String.Format("Variable {0} is used as placeholder but not found in the variable collection. Make sure its spelled correctly and exists in the package or task variable collection (NOTE: variable names are case-sensetive).", placeHolder.Key))
            End If

        Next

        Return validationMessage
    End Function

    Public Shared Function GetPlaceHolders(message As String) As Hashtable
        Dim listOfPlaceHolders As New Hashtable()
        ' Group 1 captures "Namespace::Name", and group 2 captures an optional ",Format" including
        ' the leading comma. Unlike the pattern in ReplaceVariablesInMessage, this one does not
        ' allow "$" in the namespace, so such placeholders are never reported here.
        Dim rgx1 As New System.Text.RegularExpressions.Regex("\{\{([a-zA-Z0-9_]+::[a-zA-Z0-9_]+)(,[a-zA-Z0-9]+)?\}\}")
        Dim matches = rgx1.Matches(message)

        For Each m As Match In matches
            Dim varName As String = m.Groups(1).Value
            Dim varformat As String = m.Groups(2).Value
            ' Keyed by variable name, with the first format seen kept. "{{User::A,N2}}
            ' {{User::A}}" gives a single entry, User::A mapped to ",N2".
            If Not listOfPlaceHolders.ContainsKey(varName) Then
                listOfPlaceHolders.Add(varName, varformat)
            End If
        Next

        Return listOfPlaceHolders
    End Function

    Public Shared Function ReplaceVariablesInMessage(message As String, variables As VariableDispenser) As String
        ' Each match is resolved through the VariableDispenser overload of GetVariable, which
        ' locks the variable for reading and throws when it does not exist. The format group may
        ' contain only letters and digits, so "{{User::D,yyyyMMdd}}" matches but a format with
        ' dashes does not.
        Dim rgx1 As New System.Text.RegularExpressions.Regex("\{\{([\$a-zA-Z0-9_]+::[a-zA-Z0-9_]+)(,[a-zA-Z0-9]+)?\}\}")
        Dim matches = rgx1.Matches(message)

        For Each m As Match In matches
            'Loop through variables, and find variables we need to replace in the SQL
            Dim varName As String = m.Groups(1).Value
            Dim varVal As String = CStr(GetVariable(variables, varName))
            Dim varFormat As String = [String].Empty
            ' Group(2).Value is an empty string, not Nothing, when no format is present. That is
            ' why the empty-format branch below is selected by its length.
            If Not m.Groups(2).Value Is Nothing Then
                varFormat = m.Groups(2).Value.ToString().Replace(",", "")
            End If
            If varFormat.Length = 0 Then
                If String.IsNullOrEmpty(varVal) Then
                    varVal = ""
                End If
                ' The matched text is reused as a regex pattern with "$" escaped. In the
                ' replacement text, "$" is doubled so it stays literal. A value of "Cost $5"
                ' becomes "Cost $$5" in the replacement and "Cost $5" in the output. Every
                ' occurrence of the placeholder is replaced on its first match.
                message = System.Text.RegularExpressions.Regex.Replace(message, m.Value.Replace("$", "\$"), varVal.Replace("$", "$$"))
            Else
                ' With ",N2", the format string becomes "{0:N2}". The value "1234.5" is numeric,
                ' so it is converted to Double and formatted as "1,234.50" in the current culture.
                ' Date-like strings become DateTime, and anything else stays a string.
                Dim varForm As String = "{0:" + varFormat + "}"
                Dim newVarVal As Object
                If IsNumeric(varVal) Then
                    newVarVal = Convert.ToDouble(varVal)
                ElseIf IsDate(varVal) Then
                    newVarVal = Convert.ToDateTime(varVal)
                Else
                    newVarVal = Convert.ToString(varVal)
                End If

                Try
                    message = System.Text.RegularExpressions.Regex.Replace(message, m.Value.Replace("$", "\$"), String.Format(varForm, newVarVal).Replace("$", "$$"))
                Catch ex As Exception
                    ' Any formatting failure surfaces as a FormatException naming the variable,
                    ' the value and the format, instead of the underlying exception.
                    Throw New FormatException(String.Format("Could not format variable '{0}' with value '{1}' using formatter '{2}'", varName, varVal, varFormat))
                End Try

            End If
        Next

        Return message
    End Function

    ''' <summary>
    ''' Replaces "<@variablenamespace::variablename>" with value from SQL stament (inside of the script task for execute SQL or parametric lookup 
    ''' </summary>
    ''' <param name="sql">The SQL Text to be replaced</param>
    ''' <param name="variables">The list of variables</param>
    ''' <param name="convertDatesToUTC">When true will input datetime columns output in universal time with ISO 8601 formatting yyyy-MM-ddTHH:mm:ssZ, when false local time is used with same format.</param>
    ''' <returns>Returns SQL with replacements</returns>
    ''' <remarks>
    ''' 1/8/2018 - Fix formatting for datetime parameters </remarks>
    Public Shared Function ReplaceVariablesInSql(ByVal sql As String, ByVal variables As Variables, Optional convertDatesToUTC As Boolean = False) As String
        ' Matches "<@Namespace::Name>" with an optional ",flag" made of letters only. Group 3
        ' holds the flag, and it is read with Convert.ToBoolean, so only "true" or "false" in any
        ' case are accepted.
        Dim rgx As New Regex("<@([\$a-zA-Z0-9_]+::[a-zA-Z0-9_]+)(,([a-zA-Z]+))?>")
        Dim matchList = rgx.Matches(sql)

        For Each m As Match In matchList
            'Loop through variables, and find variables we need to replace in the SQL
            Dim varName As String = m.Groups(1).Value
            Dim [Variable] As Variable = variables(varName)
            Dim value As String = String.Empty
            Dim repeatQuote As Boolean = True
            ' This pattern always yields four groups (0 to 3), so the count test always passes. An
            ' absent flag shows up as an empty group 3 and leaves repeatQuote True.
            If m.Groups.Count > 3 Then
                If m.Groups(3).Value.Length > 0 Then
                    repeatQuote = Convert.ToBoolean(m.Groups(3).Value)
                End If
            End If
            ' By default, single quotes are doubled for embedding inside a SQL literal that the
            ' SQL text itself supplies. "O'Neil" becomes O''Neil. "<@User::Name,false>" inserts
            ' O'Neil unchanged.
            If repeatQuote Then
                value = [Variable].Value.ToString().Replace("'", "''")
            Else
                value = [Variable].Value.ToString()
            End If
            ' The string produced above is parsed back with Convert.ToDateTime and rewritten in
            ' the fixed "yyyy-MM-ddTHH:mm:ssZ" pattern, so the result does not depend on the
            ' culture the variable was formatted in.
            If [Variable].DataType = TypeCode.DateTime Then
                'US 18014 : Executesql returns time value in UTC timestamp. Here, it replaces values retrieved from database in local time and converts to UTC format.
                If convertDatesToUTC Then
                    value = Convert.ToDateTime(value).ToUniversalTime().ToString("yyyy-MM-ddTHH:mm:ssZ")
                Else
                    value = Convert.ToDateTime(value).ToString("yyyy-MM-ddTHH:mm:ssZ")
                End If
            End If
            ' The same "$" escaping as in ReplaceVariablesInMessage keeps the match text and the
            ' value literal during replacement.
            sql = Regex.Replace(sql, m.Value.Replace("$", "\$"), value.Replace("$", "$$"))
        Next
        Return sql

    End Function

    ''' <summary>
    '''Get the value of variable "variableName", throw an exception if not found
    ''' </summary>
    Public Shared Function GetVariable(variables As VariableDispenser, variableName As String) As Object
        ' The existence check comes before locking, so a missing name raises "does not exist"
        ' instead of a lock failure. The Finally block releases the read lock whether the value is
        ' read, read as sensitive, or the exception is rethrown.
        If variables.Contains(variableName) Then
            Dim vars As Variables = Nothing

            variables.LockOneForRead(variableName, vars)
            If vars IsNot Nothing Then
                Dim val As Object
                Try
                    val = vars(variableName).Value
                Catch ex As DtsRuntimeException
                    ' Reading Value on a sensitive variable raises a DtsRuntimeException whose
                    ' message contains "sensitive". In that case only, the value is re-read with
                    ' GetSensitiveValue, and any other runtime error is rethrown.
                    If ex.Message.Contains("sensitive") Then
                        val = vars(variableName).GetSensitiveValue()
                    Else
                        Throw
                    End If
                Finally
                    vars.Unlock()
                End Try

                Return val
            Else
                Throw New Exception(String.Format("Could not retrieve the value for variable '{0}'", variableName))
            End If
        Else
            Throw New Exception(String.Format("Variable '{0}' does not exist", variableName))
        End If
    End Function

    ''' <summary>
    '''Set the value of variable "variableName", throw an exception if not found
    ''' </summary>
    Public Shared Sub SetVariable(variables As VariableDispenser, variableName As String, value As Object, converType As Boolean)
        If variables.Contains(variableName) Then
            Dim vars As Variables = Nothing
            Try
                ' The write lock is taken inside the Try, so the Finally block below releases it
                ' on every path once vars has been filled, including conversion failures.
                variables.LockOneForWrite(variableName, vars)
                If vars IsNot Nothing Then
                    If converType Then
                        'Make sure the data types match
                        Dim v As Variable = vars(variableName)
                        If value Is Nothing Then
                            v.Value = Nothing
                        Else
                            ' A variable whose DataType is UInt16 receives a Char produced by
                            ' Convert.ToChar, so 65 or "A" both store 'A'. Every other type goes
                            ' through Convert.ChangeType to the variable's own TypeCode, and a
                            ' Nothing value is stored as is.
                            If v.DataType = TypeCode.UInt16 Then
                                v.Value = Convert.ToChar(value)
                            Else
                                v.Value = Convert.ChangeType(value, v.DataType)
                            End If
                        End If
                    Else
                        vars(variableName).Value = value
                    End If
                Else
                    Throw New Exception(String.Format("Could not set the value for variable '{0}'", variableName))
                End If
            Finally
                If vars IsNot Nothing Then
                    vars.Unlock()
                End If
            End Try
        Else
            Throw New Exception(String.Format("Variable '{0}' does not exist", variableName))
        End If
    End Sub

    Public Shared Sub SetVariable(variables As VariableDispenser, variableName As String, value As Object)
        ' Stores the value as given, without converting it to the variable's declared type.
        SharedMethods.SetVariable(variables, variableName, value, False)
    End Sub

    Public Shared Function ValidateFileConnectionManager(connections As Connections, managerName As String) As Boolean
        ' CreationName must equal "FILE" or "FLATFILE" exactly, with a case-sensitive comparison.
        ' Any other manager type, a missing manager, or an empty name raises an exception, so a
        ' True result is the only value this overload returns.
        Dim FILE_MANAGER_TYPE() As String = {"FILE", "FLATFILE"}
        If Not String.IsNullOrEmpty(managerName) Then
            Dim connFile As ConnectionManager = connections(managerName)
            If connFile IsNot Nothing Then
                If Array.Exists(FILE_MANAGER_TYPE, Function(c) connFile.CreationName = c) Then
                    Return True
                Else
                    Throw New Exception("The selected connection manager " + managerName + " is not of type " + String.Join(" or ", FILE_MANAGER_TYPE))
                End If
            Else
                Throw New Exception("Could not find connection manager " + managerName)
            End If
        Else
            Throw New Exception("Local ManagerName is null or empty")
        End If
    End Function

    Public Shared Function ValidateFileConnectionManager(connections As Connections, events As IDTSComponentEvents, managerName As String) As Boolean
        ' Reports the same problems as the overload above, but through FireInformation events
        ' under the source name "ValidationConnectionIsFileType", and returns False instead of
        ' throwing.
        Dim FILE_MANAGER_TYPE() As String = {"FILE", "FLATFILE"}
        Dim connName As String = "ValidationConnectionIsFileType"
        If Not String.IsNullOrEmpty(managerName) Then
            Dim connFile As ConnectionManager = connections(managerName)
            If connFile IsNot Nothing Then
                If Array.Exists(FILE_MANAGER_TYPE, Function(c) connFile.CreationName = c) Then
                    Return True
                End If
            Else
                events.FireInformation(0, connName, "Could not find connection manager " + managerName, "", 0, False)
            End If
            events.FireInformation(0, connName, "The selected connection manager " + managerName + " is not of type " + String.Join(" or ", FILE_MANAGER_TYPE), "", 0, False)
        Else
            events.FireInformation(0, connName, "Local ManagerName is null or empty", "", 0, False)
        End If
        Return False
    End Function

    Public Overloads Shared Function GetFileConnectionManager(connections As Connections, managerName As String) As String
        ' Validation throws on failure, so in practice this overload either returns the text form
        ' of what AcquireConnection yields (for file managers, the path) or raises an exception.
        If ValidateFileConnectionManager(connections, managerName) Then
            Return connections(managerName).AcquireConnection(Nothing).ToString()
        End If
        Return Nothing
    End Function

    Public Overloads Shared Function GetFileConnectionManager(connections As Connections, events As IDTSComponentEvents, managerName As String) As String
        ' Returns Nothing whenever the event-reporting validation returns False. Callers must
        ' check for Nothing before using the path.
        If ValidateFileConnectionManager(connections, events, managerName) Then
            Return connections(managerName).AcquireConnection(Nothing).ToString()
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Set the value of custom property by propName
    ''' </summary>
    Public Shared Sub SetCustomProperty(props As IDTSCustomPropertyCollection100, name As String, value As Object)
        ' The property must already exist, because the indexer is used directly.
        ' SetCustomPropertySafe creates the property when it is missing.
        props(name).Value = value
    End Sub


    ''' <summary>
    '''Convert the column mapping collection to XML string
    ''' </summary>
    Public Shared Function ConvertMappingsIntoXML(columnMappings As List(Of ColumnMapping)) As String
        ' The element layout must match the XPath and child names read back by
        ' ConvertXMLIntoMappings, so the two templates and that reader have to change together.
        Dim MAPPINGS_XML_TEMPLATE As [String] = "<ColumnMappings>{0}</ColumnMappings>"
        Dim MAPPING_XML_TEMPLATE As [String] = "<Mapping><InputColumn>{0}</InputColumn><DestinationColumn>{1}</DestinationColumn><IsKey>{2}</IsKey><IsDestinationIdentity>{3}</IsDestinationIdentity></Mapping>"

        Dim sbFieldMapping As New StringBuilder(200)

        For Each cm As ColumnMapping In columnMappings
            'Escape "&" and other special characters and append the mapping XML to the total XML
            sbFieldMapping.AppendFormat(MAPPING_XML_TEMPLATE, System.Security.SecurityElement.Escape(cm.InputColumn), System.Security.SecurityElement.Escape(cm.DestinationColumn), cm.IsKey, cm.IsDestinationIdentity)
        Next

        ' An empty mapping list returns an empty string instead of an empty root element.
        ' ConvertXMLIntoMappings treats that empty string as "no mappings".
        If sbFieldMapping.Length > 0 Then
            'Build the final field mapping XML
            Return [String].Format(MAPPINGS_XML_TEMPLATE, sbFieldMapping.ToString())
        End If
        Return [String].Empty
    End Function

    ''' <summary>
    ''' Convert XML string to column mapping collection
    ''' </summary>
    Public Shared Function ConvertXMLIntoMappings(columnMappingsXML As String) As List(Of ColumnMapping)
        Dim columnMappings As New List(Of ColumnMapping)
        ' An empty string short-circuits to an empty list without parsing. Each Mapping must
        ' contain InputColumn, DestinationColumn and IsKey. IsDestinationIdentity is optional, so
        ' XML written without it leaves the property at its default.
        If columnMappingsXML.Length > 0 Then
            Dim doc As New XmlDocument()
            ' Clearing the resolver stops the document from fetching any external resource while
            ' the XML is loaded.
            doc.XmlResolver = Nothing
            doc.LoadXml(columnMappingsXML)
            Dim colMapXml As XmlNodeList = doc.SelectNodes("//ColumnMappings/Mapping")
            If colMapXml IsNot Nothing Then
                For i As Integer = 0 To colMapXml.Count - 1
                    Dim fieldMap As XmlNode = colMapXml(i)
                    Dim inputColumn As XmlNode = fieldMap.SelectSingleNode("InputColumn")
                    Dim destinationColumn As XmlNode = fieldMap.SelectSingleNode("DestinationColumn")
                    Dim isKey As XmlNode = fieldMap.SelectSingleNode("IsKey")
                    Dim isDestinationIdentity As XmlNode = fieldMap.SelectSingleNode("IsDestinationIdentity")
                    Dim cm As New ColumnMapping()
                    cm.InputColumn = inputColumn.InnerText
                    cm.DestinationColumn = destinationColumn.InnerText
                    cm.IsKey = Convert.ToBoolean(isKey.InnerText)
                    If isDestinationIdentity IsNot Nothing Then
                        cm.IsDestinationIdentity = Convert.ToBoolean(isDestinationIdentity.InnerText)
                    End If
                    columnMappings.Add(cm)
                Next
            End If
        End If

        Return columnMappings
    End Function

    ''' <summary>
    ''' Fix tablename for quotations
    ''' </summary>
    Public Shared Function FixTableName(tableName As String) As String
        ' Splits on dots that sit outside brackets. Each token is either a run without "." or "[",
        ' or a bracketed segment. "dbo.My Table" becomes "[dbo].[My Table]", and
        ' "[db].[dbo].[T.x]" keeps the dot inside "[T.x]" as part of the name.
        Dim matches = Regex.Matches(tableName, "([^\.\[]+)|\[([^\]]*)\]")
        Dim lstMatches As List(Of String) = (From m As Match In matches Select m.Value).ToList()
        Dim strTableName As String = [String].Empty

        For Each match As String In lstMatches
            If strTableName.Length > 0 Then
                strTableName += "."
            End If
            strTableName += String.Format("[{0}]", match.Replace("[", "").Replace("]", ""))
        Next
        Return strTableName
    End Function

    ''' <summary>
    ''' Get the table name without database, schema and brackets
    ''' </summary>
    Public Shared Function GetJustTableName(tableName As String) As String
        ' Uses the same tokenizing as FixTableName and keeps the last of one to three parts, so
        ' "db.dbo.Orders" gives "Orders". With four parts, none of the branches applies and the
        ' whole input is returned without brackets: "[srv].[db].[dbo].[T]" gives "srv.db.dbo.T".
        Dim matches = Regex.Matches(tableName, "[^\.\[]+|\[([^\]]*)\]")
        Dim lstMatches As List(Of String) = (From m As Match In matches Select m.Value).ToList()
        If lstMatches.Count = 3 Then
            tableName = lstMatches(2)
        End If
        If lstMatches.Count = 2 Then
            tableName = lstMatches(1)
        End If
        If lstMatches.Count = 1 Then
            tableName = lstMatches(0)
        End If
        Return tableName.Replace("[", "").Replace("]", "")
    End Function

    ''' <summary>
    ''' Check if given property exists and has value entered
    ''' </summary>
    Public Shared Function DoesPropertyHaveValue(customProperty As Microsoft.SqlServer.Dts.Pipeline.Wrapper.IDTSCustomProperty100) As Boolean
        If customProperty IsNot Nothing Then
            If customProperty.Value IsNot Nothing Then
                ' A whitespace-only value counts as having no value.
                Return customProperty.Value.ToString().Trim().Length > 0
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Tag XML as sensitive
    ''' </summary>
    Public Shared Function CreateSensitiveElement(doc As XmlDocument, elementName As String, data As String) As XmlElement
        ' The element is created in the DTS namespace and tagged Sensitive="1". The attribute
        ' itself carries no namespace.
        Dim element As XmlElement = TryCast(doc.CreateNode(XmlNodeType.Element, elementName, "www.microsoft.com/SqlServer/Dts"), XmlElement)
        element.InnerText = data
        Dim attribute As XmlAttribute = doc.CreateAttribute("Sensitive")
        attribute.Value = "1"
        element.Attributes.Append(attribute)
        Return element
    End Function

    ''' <summary>
    ''' Read the whole content of the file "fileName"
    ''' </summary>
    Public Shared Function GetFileContent(fileName As String) As String
        Dim sr As StreamReader = Nothing

        Try
            ' StreamReader detects the encoding from a byte-order mark and falls back to UTF-8.
            ' The reader is closed in the Finally block on both success and failure.
            sr = New StreamReader(fileName)
            Return sr.ReadToEnd()
        Catch ex As Exception
            Throw
        Finally
            If sr IsNot Nothing Then
                sr.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Serializes the list object to XML string </summary>
    ''' <typeparam name="T">eg. List(Of String), List(Of Person)</typeparam>
    ''' <param name="obj">Object reference</param>
    ''' <returns>Returns a XML string containing the object serialized in XML format</returns>
    Public Shared Function SerializeListObject(Of T)(obj As IEnumerable(Of T)) As String
        Try
            Dim xmlStream As New MemoryStream()
            ' The serializer is built for List(Of T), so any IEnumerable is first copied into a
            ' List(Of T). The output can only be read back by DeserializeListObject with the same
            ' T.
            Dim serializer As New XmlSerializer(GetType(List(Of T)))
            Dim xmlWriter As New XmlTextWriter(xmlStream, Encoding.UTF8)
            serializer.[Serialize](xmlWriter, If(obj Is Nothing, Nothing, New List(Of T)(obj)))
            xmlStream = CType(xmlWriter.BaseStream, MemoryStream)
            Return UTF8ByteArrayToString(xmlStream.ToArray())
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' DeSerializes the object from XML string </summary>
    ''' <typeparam name="T">eg. List(Of String), List(Of Person)</typeparam>
    ''' <param name="xml">XML string created with SerializeListObject</param>
    ''' <returns>Returns a list of objects .</returns>
    Public Shared Function DeserializeListObject(Of T)(xml As String) As List(Of T)
        Dim serializer As New XmlSerializer(GetType(List(Of T)))
        ' The string is turned back into UTF-8 bytes, the counterpart of UTF8ByteArrayToString
        ' used during serialization. The XML root must be the one XmlSerializer produces for
        ' List(Of T).
        Dim memStream As New MemoryStream(StringToUTF8ByteArray(xml))
        Return DirectCast(serializer.Deserialize(memStream), List(Of T))
    End Function

    Private Shared Function UTF8ByteArrayToString(characters As [Byte]()) As [String]
        ' A new UTF8Encoding() is created without the byte-order-mark flag. GetString decodes the
        ' bytes exactly as they are.
        Dim encoding As New UTF8Encoding()
        Dim constructedString As [String] = encoding.GetString(characters)
        Return (constructedString)
    End Function

    Private Shared Function StringToUTF8ByteArray(pXmlString As [String]) As [Byte]()
        ' A new UTF8Encoding() is created without the byte-order-mark flag, so GetBytes returns
        ' only the encoded characters.
        Dim encoding As New UTF8Encoding()
        Dim byteArray As [Byte]() = encoding.GetBytes(pXmlString)
        Return byteArray
    End Function

    Public Shared Function EmptyToNull(str As String) As String
        ' Both Nothing and "" become Nothing.
        If [String].IsNullOrEmpty(str) Then
            Return Nothing
        End If
        Return str
    End Function

    Public Shared Function NullToEmpty(str As String) As String
        ' Only Nothing is replaced. Other strings, including whitespace-only ones, pass through
        ' unchanged.
        If str Is Nothing Then
            Return [String].Empty
        End If
        Return str
    End Function

    Public Shared Sub SetCustomPropertySafe(propName As String, value As Object, props As IDTSCustomPropertyCollection100, Optional ContainsID As Boolean = False)
        ' Updates the first property with an exact, case-sensitive name match, or creates one when
        ' none exists. ContainsID only takes effect when the property is created.
        For Each prop As IDTSCustomProperty100 In props
            If prop.Name = propName Then
                prop.Value = value
                Return
            End If
        Next
        CreateCustomProperty(propName, value, props, ContainsID)
    End Sub

    ''' <summary>
    ''' The private overload is chosen by its parameter types. It creates a bare property with no
    ''' description, type converter or expression type, unlike CreateCustomPropertyInCollection.
    ''' </summary>
    Private Shared Sub CreateCustomProperty(propName As String, value As Object, props As IDTSCustomPropertyCollection100, Optional ContainsID As Boolean = False)
        Dim prop As IDTSCustomProperty100 = props.[New]()
        prop.Name = propName
        prop.Value = value
        prop.ContainsID = ContainsID
    End Sub

    Public Shared Function GetVirtualInput(mMetaData As IDTSComponentMetaData100) As IDTSVirtualInput100
        ' Returns Nothing for Nothing metadata or for a component with no inputs, unlike
        ' FindUpstreamVirtualInputColumnByName, which indexes input 0 directly.
        If mMetaData IsNot Nothing Then
            If mMetaData.InputCollection.Count > 0 Then
                Return mMetaData.InputCollection(0).GetVirtualInput()
            End If
        End If

        Return Nothing
    End Function

    Public Shared Function GetDataflowException(ex As Exception, metadata As IDTSComponentMetaData100) As String
        ' For COM exceptions, the HRESULT in ErrorCode is translated into the component's own
        ' error text through GetErrorDescription. Without metadata, or for other exception types,
        ' the plain Message is used.
        If TypeOf ex Is COMException AndAlso metadata IsNot Nothing Then
            Dim comEx As COMException = DirectCast(ex, COMException)
            Return metadata.GetErrorDescription(comEx.ErrorCode)
        Else
            Return ex.Message
        End If
    End Function

    Public Shared Function GetException(prompt As Exception) As String
        Dim errMsg As String = ""
        Dim depth As Integer
        ' Builds the message chain, indenting each inner exception by three more spaces per level.
        ' Outer "A" with inner "B" and inner-inner "C" gives "A", then "   B", then "      C" on
        ' separate lines. A Nothing argument returns "".
        If TypeOf prompt Is Exception Then
            Dim ex As Exception = prompt
            errMsg = ex.Message
            While ex.InnerException IsNot Nothing
                depth += 1
                ex = ex.InnerException
                If ex Is Nothing Then
                    Exit While
                End If
                errMsg += Environment.NewLine & Space(depth * 3) & ex.Message
            End While
        ElseIf prompt Is Nothing Then
            Return ""
        Else
            errMsg = prompt.ToString()
        End If
        Return errMsg
    End Function

    Public Shared Function GetDbType(type As Type) As DbType
        Dim name As String = type.Name
        Dim tp As DbType = DbType.String
        Try
            ' The CLR type name is parsed case-insensitively as a DbType member, so Int32,
            ' Decimal, Guid and Boolean map by name.
            tp = CType(System.[Enum].Parse(GetType(DbType), name, True), DbType)
        Catch exTp As Exception
            ' "Byte[]" is not a DbType name, so the failed parse is caught here and mapped to
            ' Binary. TimeSpan maps to Time. Any other unmatched type keeps the String default.
            If type.FullName = "System.Byte[]" Then
                Return DbType.Binary
            ElseIf type.FullName = "System.TimeSpan" Then
                'Added 1/22/2016 Return Time type (MAP-1897/MAP-1898)
                Return DbType.Time
            End If
        End Try

        Return tp
    End Function

    Public Shared Function GetRowType(rowCurr As DataRow) As Type
        Dim tp As Type = GetType([DBNull])
        Try
            ' Reads the "DataType" column of a schema-table row. A missing or non-Type entry
            ' leaves the DBNull type, which is not in the type tables below.
            tp = DirectCast(rowCurr("DataType"), Type)
        Catch exPeek As Exception
        End Try

        Return tp
    End Function

    ''' <summary>
    ''' Get information about this data type from the DataRecord.
    ''' </summary>
    Public Shared Sub GetDtsTypeFromDataRecord(rowCurr As DataRow, isSqlClient As Boolean, ByRef DtsType As DataType, ByRef Length As Integer, ByRef Precision As Integer, ByRef Scale As Integer, ByRef CodePage As Integer)
        Dim tp As Type = GetType([DBNull])
        ' All outputs are reset first, so every early Return below leaves Length, Precision and
        ' Scale at 0. The DBTIME2, DBTIMESTAMP2, DBDATE and BYTES (user-defined type) cases
        ' therefore never reach the length and scale logic at the end.
        DtsType = DataType.DT_EMPTY
        Length = 0
        Precision = 0
        Scale = 0
        CodePage = 0

        Try
            ' Special case for user-defined types: map to DT_BYTES.
            If isSqlClient AndAlso CInt(rowCurr("ProviderType")) = 29 Then
                ' SqlDbType.Udt
                DtsType = DataType.DT_BYTES
                Return
            End If
            ' The row is a schema-table row. The columns "DataType", "ProviderType", "IsLong",
            ' "ColumnSize", "DataTypeName", "NumericPrecision" and "NumericScale" are all read
            ' from it, and only the SqlClient path consults ProviderType.
            tp = GetRowType(rowCurr)
            ' Special case for date/time/datetime in SQL Server: To preserve the semantics for that type, we map a SQL datetime to
            ' a SSIS datetime and not a SSIS timestamp.

            If tp.Equals(GetType(TimeSpan)) Then
                If isSqlClient AndAlso CInt(rowCurr("ProviderType")) = 32 Then
                    'SqlDbType.Time
                    'map to DT_DBTIME2
                    DtsType = DataType.DT_DBTIME2
                    Return
                End If
                DtsType = DataType.DT_DBTIME
            ElseIf tp.Equals(GetType(DateTime)) Then
                If isSqlClient AndAlso CInt(rowCurr("ProviderType")) = 33 Then
                    'SqlDbType.DateTime2
                    DtsType = DataType.DT_DBTIMESTAMP2
                    Return
                End If
                If isSqlClient AndAlso CInt(rowCurr("ProviderType")) = 31 Then
                    ' SqlDbType.Date
                    DtsType = DataType.DT_DBDATE
                    Return
                End If
                DtsType = DataType.DT_DBTIMESTAMP
            Else
                ' Every CLR type without a special case goes through the parallel-array mapping.
                ' For example, Int32 becomes DT_I4 and String becomes DT_WSTR.
                DtsType = DataRecordTypeToBufferType(tp)
            End If
        Catch uex As Microsoft.SqlServer.Dts.Pipeline.UnsupportedDataRecordTypeException
            DtsType = DataType.DT_NTEXT
        End Try

        ' Special case for LONG types.
        If CBool(rowCurr("IsLong")) Then
            ' Long columns become BLOBs: DT_WSTR turns into DT_NTEXT, and DT_BYTES turns into
            ' DT_IMAGE.
            If DtsType = DataType.DT_WSTR Then
                ' NTEXT
                DtsType = DataType.DT_NTEXT
            ElseIf DtsType = DataType.DT_BYTES Then
                DtsType = DataType.DT_IMAGE
            End If
        End If

        If DtsType = DataType.DT_WSTR Then
            ' For nvarchar(50), ColumnSize is 50 and the result is DT_WSTR with length 50. A size
            ' above 4000, such as the 2147483647 reported for nvarchar(max), switches the column
            ' to DT_NTEXT.
            Length = CInt(rowCurr("ColumnSize"))
            If Length <= 0 OrElse Length > 4000 Then
                ' Length = 0 will result in BLOB type (DT_NTEXT)
                Length = 0
                DtsType = DataType.DT_NTEXT
            End If
        ElseIf DtsType = DataType.DT_BYTES Then
            ' The same rule applies to binary data, with an 8000-byte limit before the column
            ' switches to DT_IMAGE.
            Length = CInt(rowCurr("ColumnSize"))
            If Length <= 0 OrElse Length > 8000 Then
                ' Length = 0 will result in BLOB type (DT_IMAGE)
                Length = 0
                DtsType = DataType.DT_IMAGE
            End If
        ElseIf DtsType = DataType.DT_NUMERIC Then
            ' For data sources that do not provide NumericPrecision and/or NumericScale, we default to the
            ' NUMERIC(38,4) data type.
            ' Most numeric data types in Access, Oracle and SqlServer provide both NumericPrecision and NumericScale.
            ' The ODBC types are a notable exception: SQL_DOUBLE and SQL_FLOAT are just two examples.

            If rowCurr("DataTypeName").ToString().Contains("money") Then
                ' A substring test on the provider's type name. Exactly "money" gets precision 19
                ' and scale 4. Any other name containing "money" gets precision 10 and scale 4.
                ' Both become DT_CY and return immediately.
                If rowCurr("DataTypeName").ToString() = "money" Then
                    'money
                    Precision = 19
                    Scale = 4
                Else
                    'smallmoney
                    Precision = 10
                    Scale = 4
                End If
                DtsType = DataType.DT_CY
                Return
            End If

            Try
                ' Convert.ToInt16 on DBNull throws InvalidCastException, which is a
                ' SystemException. A provider that reports no precision therefore gets 38 and,
                ' below, a scale of 255.
                Precision = Convert.ToInt16(rowCurr("NumericPrecision"), CultureInfo.InvariantCulture)
            Catch exPrec As SystemException
                ' Precision defaults to 38.
                Precision = 38
            End Try
            Try
                Scale = Convert.ToInt16(rowCurr("NumericScale"), CultureInfo.InvariantCulture)
            Catch exScale As SystemException
                ' Scale defaults to 255.
                Scale = 255
            End Try

            ' Precision is clamped to 38 only when the provider reported something non-zero. A 0/0
            ' pair leaves precision at 0.
            If Precision <> 0 OrElse Scale <> 0 Then
                ' SQLProviders are unreliable in returning precision.
                If Precision < 1 OrElse Precision > 38 Then
                    Precision = 38
                End If
            End If

            ' Worked cases. Precision 15 with scale 255 gives scale 15 and precision 30. Precision
            ' 28 with scale 255 gives scale 10 and precision 38. The DBNull defaults 38/255 give
            ' scale 0, raised to 4, so the result is NUMERIC(38,4).
            If Scale < 0 OrElse Scale > 37 Then
                ' Special fix up to handle situations were we can return valid precision and scale values
                ' Allows compatibility with DT_CY.
                If Precision <= 19 Then
                    Scale = Precision
                    Precision = Scale * 2
                Else
                    Scale = 38 - Precision
                    Precision = 38
                    If Scale < 4 Then
                        Scale = 4
                    End If
                End If

            End If
        ElseIf DtsType = DataType.DT_DBTIME2 OrElse DtsType = DataType.DT_DBTIMESTAMP2 OrElse DtsType = DataType.DT_DBTIMESTAMPOFFSET Then
            Try
                ' The scale for the time and offset types must be 0 to 7. Out-of-range values and
                ' unreadable values both become 7.
                Scale = Convert.ToInt16(rowCurr("NumericScale"), CultureInfo.InvariantCulture)
                If Scale < 0 OrElse Scale > 7 Then
                    Scale = 7
                End If
            Catch exScale As SystemException
                ' Scale defaults to 7.
                Scale = 7
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Convert a data record type to the corresponding buffer type.
    ''' </summary>
    Public Shared Function DataRecordTypeToBufferType(type As Type) As DataType
        ' This array is index-aligned with the type array in idxOfDataRecordType. Int32 is at
        ' index 9 there and DT_I4 is at index 9 here. Adding or reordering an entry in one array
        ' requires the same change in the other.
        Dim types() As DataType = {DataType.DT_WSTR, DataType.DT_BYTES, DataType.DT_DBTIMESTAMP, DataType.DT_DBTIMESTAMPOFFSET, _
            DataType.DT_DBTIME2, DataType.DT_NUMERIC, DataType.DT_GUID, DataType.DT_I1, DataType.DT_I2, DataType.DT_I4, _
            DataType.DT_I8, DataType.DT_BOOL, DataType.DT_R4, DataType.DT_R8, DataType.DT_UI1, DataType.DT_UI2, DataType.DT_UI4, _
            DataType.DT_UI8, DataType.DT_CY}
        Return types(idxOfDataRecordType(type))
    End Function

    Public Shared Function idxOfDataRecordType(type As Type) As Integer
        ' Any type from the Microsoft.SqlServer.Types assembly returns index 1 and is treated as
        ' DT_BYTES.
        If type.FullName.Contains("Microsoft.SqlServer.Types") Then
            Return 1
        End If
        ' The first match wins, so Decimal resolves to index 5 (DT_NUMERIC). Types that are not
        ' listed raise UnexpectedColumnTypeException.
        Dim arr() As Type = {GetType(String), GetType([Byte]()), GetType(DateTime), GetType(DateTimeOffset), GetType(TimeSpan), GetType([Decimal]), GetType(System.Guid), GetType(SByte), GetType(Int16), GetType(Int32), _
                             GetType(Int64), GetType(Boolean), GetType(Single), GetType(Double), GetType([Byte]), GetType(UInt16), GetType(UInt32), GetType(UInt64), GetType([Decimal])}
        For i = 0 To arr.Length - 1
            If type.Equals(arr(i)) Then
                Return i
            End If
        Next

        Throw New UnexpectedColumnTypeException("Unexpected column type: " + type.ToString())
    End Function

    ''' <summary>
    ''' Convert a buffer type to the corresponding data record type.
    ''' </summary>
    Public Shared Function BufferTypeToDataRecordType(type As DataType) As Type
        ' This array is index-aligned with the DataType array in idxOfBufferType, which has one
        ' more entry than the reverse mapping because DT_STR also maps to String. DT_I4 is at
        ' index 10 there and Int32 is at index 10 here.
        Dim types() As Type = {GetType(String), GetType(String), GetType([Byte]()), GetType(DateTime), GetType(DateTimeOffset), GetType(TimeSpan), GetType([Decimal]), GetType(System.Guid), GetType(SByte), GetType(Int16), GetType(Int32), _
            GetType(Int64), GetType(Boolean), GetType(Single), GetType(Double), GetType([Byte]), GetType(UInt16), GetType(UInt32), GetType(UInt64), GetType([Decimal])}
        Return types(idxOfBufferType(type))
    End Function

    Public Shared Function idxOfBufferType(type As DataType) As Integer
        ' Buffer types that are not listed, such as DT_NTEXT, DT_IMAGE or DT_DBDATE, raise an
        ' exception. Callers can first narrow them with ConvertBufferDataTypeToFitManaged.
        Dim arr() As DataType = {DataType.DT_WSTR, DataType.DT_STR, DataType.DT_BYTES, DataType.DT_DBTIMESTAMP, DataType.DT_DBTIMESTAMPOFFSET, DataType.DT_DBTIME2, DataType.DT_NUMERIC, DataType.DT_GUID, DataType.DT_I1, DataType.DT_I2, _
                                 DataType.DT_I4, DataType.DT_I8, DataType.DT_BOOL, DataType.DT_R4, DataType.DT_R8, DataType.DT_UI1, DataType.DT_UI2, DataType.DT_UI4, DataType.DT_UI8, DataType.DT_CY}
        For i = 0 To arr.Length - 1
            If arr(i) = type Then
                Return i
            End If
        Next

        Throw New Exception("Unexpected column type")
    End Function

    <CLSCompliant(False)> _
    Public Shared Function ConvertBufferDataTypeToFitManaged(dt As DataType, ByRef IsLong As Boolean) As DataType
        ' This function should always return a data type that can fit into
        ' some provider's interface.

        IsLong = False

        Select Case (dt)
            Case DataType.DT_I1, DataType.DT_I2, DataType.DT_I4, DataType.DT_I8, DataType.DT_UI1, DataType.DT_UI2, DataType.DT_UI4, DataType.DT_UI8, _
                DataType.DT_R4, DataType.DT_R8, DataType.DT_GUID
                Return dt
            Case DataType.DT_BYTES, DataType.DT_WSTR, DataType.DT_NUMERIC, DataType.DT_DBTIMESTAMP
                Return dt
            Case DataType.DT_STR
                Return DataType.DT_WSTR
            Case DataType.DT_BOOL
                ' Booleans are widened to a four-byte integer, and DT_CY and DT_DECIMAL both
                ' become DT_NUMERIC.
                Return DataType.DT_I4
            Case DataType.DT_CY, DataType.DT_DECIMAL
                Return DataType.DT_NUMERIC
                ' These types may be problematic in some drivers.
            Case DataType.DT_DATE, DataType.DT_DBDATE, DataType.DT_FILETIME, DataType.DT_DBTIMESTAMP2
                Return DataType.DT_DBTIMESTAMP
            Case DataType.DT_DBTIME
                Return DataType.DT_DBTIME2
            Case DataType.DT_DBTIME2, DataType.DT_DBTIMESTAMPOFFSET
                Return dt
            Case DataType.DT_IMAGE
                IsLong = True
                Return DataType.DT_BYTES
            Case DataType.DT_TEXT, DataType.DT_NTEXT
                IsLong = True
                Return DataType.DT_WSTR
            Case Else
                ' After this point, this is an unsupported type
                Return dt
        End Select
    End Function

    Public Shared Function LoadRepoValue(conn As ConnectionManager, key As Object, defaultValue As Object) As Object
        ' The key and the default travel as the two ParamArray elements that SaveOrLoadTableValue
        ' accepts in load mode. The default is returned only when the query yields no row.
        Return SaveOrLoadTableValue(conn, True, SAVED_VALUES_TABLE, SAVED_VALUES_KEY_COL, SAVED_VALUES_VALUE_COL, SAVED_VALUES_LAST_SAVED_ON_COL, key, defaultValue)
    End Function

    Public Shared Function SaveRepoValue(conn As ConnectionManager, ParamArray keyvalPair() As Object) As Object
        ' Any number of key/value pairs can be saved in one batch. The first value is returned so
        ' the call can be used inline, which requires at least two arguments.
        SaveOrLoadTableValue(conn, False, SAVED_VALUES_TABLE, SAVED_VALUES_KEY_COL, SAVED_VALUES_VALUE_COL, SAVED_VALUES_LAST_SAVED_ON_COL, keyvalPair)
        Return keyvalPair(1)
    End Function

    ''' <summary>
    ''' Saves or Loads key-value from a table
    ''' </summary>
    ''' <param name="conn">Connection manager to connect to the database</param>
    ''' <param name="returnValue">If true, then only first odd parameter will act as a key and load the value specified by it (second parameter). If false, then key and value both will come from the passed in parameters (keyvalPair)</param>
    ''' <param name="tableName">Table from which value needs to be loaded / saved</param>
    ''' <param name="keyColName">Column name that will act as key in the table</param>
    ''' <param name="valColName">Column that will act as the value</param>
    ''' <param name="lastSavedTimeStampColName">Datetime column that tracks the time when row has been either inserted or updated (it tracks even if value remains the same)</param>
    ''' <param name="keyvalPair">
    ''' <para>When returnValue = True: Pass in key and (optionally) default value (if key does not exist in the db, then this default value will be returned) </para>
    ''' <para>When returnValue = False: Pass in key followed by value. If key already exists in the table then the value will get updated for that key. If key does not exist in the table then a new row is inserted in the table. </para></param>
    ''' <returns>Returns the value corresponding to the key</returns>
    Public Shared Function SaveOrLoadTableValue(conn As ConnectionManager, returnValue As Boolean, tableName As String, keyColName As String, valColName As String, lastSavedTimeStampColName As String, ParamArray keyvalPair() As Object) As Object
        Dim i As Integer, sbSql As New StringBuilder()
        Dim defaultValue As Object = Nothing
        ' Load mode accepts a key and an optional default. Save mode needs an even count of
        ' key/value pairs.
        If returnValue AndAlso keyvalPair.Length > 2 Then
            Throw New Exception("Invalid number of arguments supplied. Refer documentation for correct syntax.")
        End If
        If Not returnValue AndAlso keyvalPair.Length Mod 2 <> 0 Then
            Throw New Exception("Invalid number of arguments supplied. Make sure key and value both are passed (e.g. key1, val1, key2, val2...keyN, valN)")
        End If
        If returnValue Then
            If keyvalPair.Length = 2 Then
                defaultValue = keyvalPair(1)
            End If
            ' Only the key is turned into a literal by SqlQuote. The table and key column are
            ' bracketed, and the value column name is inserted as given.
            sbSql.Append(String.Format("SELECT {0} AS VAL_COL FROM [{1}] WHERE [{2}]={3}", valColName, tableName, keyColName, SqlQuote(keyvalPair(0))))
        Else
            For Each obj As Object In keyvalPair
                i = i + 1
                ' i counts elements from 1, and each even i closes a pair made of elements i-2 and
                ' i-1. ("A",1,"B",2) produces two IF NOT EXISTS … INSERT … ELSE UPDATE blocks, one
                ' per key.
                If i Mod 2 = 0 Then
                    Dim key = SqlQuote(keyvalPair(i - 2))
                    Dim val = SqlQuote(obj)
                    sbSql.AppendLine(String.Format("IF NOT EXISTS(SELECT * FROM [{1}] WHERE [{2}]={3})", valColName, tableName, keyColName, key))
                    If String.IsNullOrEmpty(lastSavedTimeStampColName) Then
                        sbSql.AppendLine(String.Format("INSERT INTO [{0}] ([{1}] , [{2}] ) VALUES ({3} , {4} )", tableName, keyColName, valColName, key, val))
                    Else
                        ' When a timestamp column is named, both the insert and the update stamp
                        ' it with the server's GETDATE(), even when the value does not change.
                        sbSql.AppendLine(String.Format("INSERT INTO [{0}] ([{1}] , [{2}] , [{3}]) VALUES ({4} , {5} , GETDATE())", tableName, keyColName, valColName, lastSavedTimeStampColName, key, val))
                    End If
                    sbSql.AppendLine("ELSE")
                    If String.IsNullOrEmpty(lastSavedTimeStampColName) Then
                        sbSql.AppendLine(String.Format("UPDATE [{0}] SET [{1}] = {2} WHERE [{3}] = {4}", tableName, valColName, val, keyColName, key))
                    Else
                        sbSql.AppendLine(String.Format("UPDATE [{0}] SET [{1}] = {2}, [{5}]=GETDATE() WHERE [{3}] = {4}", tableName, valColName, val, keyColName, key, lastSavedTimeStampColName))
                    End If

                End If
            Next
        End If

        Dim strSql As String = sbSql.ToString()

        ' The whole batch is sent as one command. In save mode the result is ExecuteNonQuery's
        ' affected-row count.
        Return ExecuteQuery(conn, returnValue, strSql, defaultValue)
    End Function

    Public Shared Function SqlQuote(v As Object) As String
        ' Nothing becomes an unquoted NULL. Any other value is quoted as text with single quotes
        ' doubled, so O'Neil becomes 'O''Neil' and 5 becomes '5'. DBNull.Value is not Nothing, so
        ' it becomes '' rather than NULL.
        If v Is Nothing Then
            Return "NULL"
        Else
            Return "'" & v.ToString().Replace("'", "''") & "'"
        End If
    End Function

    ''' <summary>
    ''' Executes the query for the provided database connection, returns the output
    ''' </summary>
    ''' <param name="isStoredProc">Pass true if SQL is stored proc otherwise false</param>
    ''' <param name="sql">SQL (or stored proc name). Use ? where variables are expected. e.g. "insert into sampletable(Col1) values(?)"</param>
    ''' <param name="timeout">SQL timeout period</param>
    ''' <param name="colIdx">Column name (when passed a column name, will return the value present at the first row and provided column) or idx (when passed an index, will return the value present at the first row and provided column index <para>Value -1 = when passed -1 then complete resultset will be returned</para>
    ''' <para>Value 0 = when passed zero, then call ExecuteScalar and this value just acts as the default value to be returned in case value returned is null.</para> </param>
    ''' <param name="vars">Variables that might be used as parameters in the query. These variables might be used by query or even updated by the stored proc. </param>
    ''' <remarks>As explained above, ExecuteScalar is called when colIdx = 0. Param name will be extracted from the variable name. e.g. for variable User::MyParam, the param name will be MyParam and variable will be updated with the value of first output or Return Value parameter (param name doesn't have to match the corresponding variable name)</remarks>
    Public Shared Function ExecuteQueryWithParamsDB(dbconn As DbConnection, isStoredProc As Boolean, sql As String, timeout As Integer, ByVal colIdx As Object, vars As Object,
                 ParamArray paramsUser() As IDbDataParameter) As Object

        Dim ret As Object = Nothing
        Dim readerHasRow As Boolean = False

        ' The connection is opened when closed but never closed here, so the caller owns its
        ' lifetime.
        If dbconn.State = ConnectionState.Closed Then
            dbconn.Open()
        End If

        Dim cmd As DbCommand = dbconn.CreateCommand()
        cmd.CommandTimeout = timeout
        If isStoredProc Then
            cmd.CommandType = CommandType.StoredProcedure
        End If

        cmd.CommandText = sql

        Dim paramValParam As IDbDataParameter = Nothing
        Dim paramReturnVal As IDbDataParameter = Nothing

        Dim requiresOutput As Boolean = False
        Dim outParamDict As Dictionary(Of IDbDataParameter, IDbDataParameter) = Nothing
        If paramsUser IsNot Nothing Then
            For Each userParam As IDbDataParameter In paramsUser
                ' Each caller parameter is copied into a provider-specific parameter from
                ' cmd.CreateParameter. The caller's Value has three meanings: an IDataParameter
                ' marks the fallback result parameter, an output or return direction carries the
                ' name of the variable that receives the result, and anything else is the input
                ' value.
                Dim dbParam As IDbDataParameter = cmd.CreateParameter()
                dbParam.ParameterName = userParam.ParameterName
                dbParam.Direction = userParam.Direction
                dbParam.DbType = userParam.DbType
                dbParam.Precision = userParam.Precision
                dbParam.Scale = userParam.Scale
                dbParam.Size = userParam.Size

                If dbParam.Direction = ParameterDirection.ReturnValue Then
                    paramReturnVal = dbParam
                End If

                ' This test runs before the direction test. A parameter whose Value is an
                ' IDataParameter is therefore never added to outParamDict, whatever its direction.
                If TypeOf userParam.Value Is IDataParameter Then
                    paramValParam = dbParam
                    dbParam.Value = Nothing
                ElseIf dbParam.Direction = ParameterDirection.InputOutput OrElse dbParam.Direction = ParameterDirection.Output OrElse dbParam.Direction = ParameterDirection.ReturnValue Then
                    requiresOutput = True
                    If outParamDict Is Nothing Then
                        outParamDict = New Dictionary(Of IDbDataParameter, IDbDataParameter)()
                    End If
                    outParamDict.Add(userParam, dbParam)
                    If dbParam.Direction = ParameterDirection.Output OrElse dbParam.Direction = ParameterDirection.ReturnValue Then
                        dbParam.Value = Nothing
                    Else
                        ' An InputOutput parameter starts from the current value of the variable
                        ' named by its Value. vars must be a VariableDispenser for this cast.
                        dbParam.Value = GetVariable(CType(vars, VariableDispenser), userParam.Value.ToString())
                    End If
                Else
                    dbParam.Value = userParam.Value
                End If

                Dim ix As Integer = cmd.Parameters.Add(dbParam)

            Next
        End If


        ' Nothing, "" or 0 runs ExecuteScalar. "-1" returns the first table of a filled DataSet.
        ' Any other value reads only the first row. A String such as "3" is treated as a column
        ' name, while the integer 3 is a column index.
        If String.IsNullOrEmpty(Convert.ToString(colIdx)) OrElse colIdx.ToString() = "0" Then
            ret = cmd.ExecuteScalar()
        Else
            If colIdx.ToString() = "-1" Then
                Dim da As IDbDataAdapter
                If TypeOf cmd Is OleDbCommand Then
                    da = New OleDbDataAdapter(CType(cmd, OleDbCommand))
                Else
                    da = New System.Data.SqlClient.SqlDataAdapter(CType(cmd, System.Data.SqlClient.SqlCommand))
                End If
                Dim ds As DataSet = New DataSet()
                Dim ix As Integer = da.Fill(ds)
                ' This Return leaves before output parameters are copied back to variables.
                Return ds.Tables(0)
            Else
                Dim rdr As IDataReader = cmd.ExecuteReader()

                While rdr.Read()
                    readerHasRow = True
                    If TypeOf colIdx Is String Then
                        ret = rdr(colIdx.ToString())
                    Else
                        ret = rdr(Convert.ToInt32(colIdx))
                    End If
                    Exit While
                End While
                rdr.Close()
            End If

        End If

        If requiresOutput Then
            For Each kvPair As KeyValuePair(Of IDbDataParameter, IDbDataParameter) In outParamDict
                Dim key As IDbDataParameter = kvPair.Key
                ' A ReturnValue parameter whose caller Value is Nothing has no target, so it is
                ' skipped.
                If key.Direction = ParameterDirection.ReturnValue AndAlso key.Value Is Nothing Then
                    Continue For
                End If
                Dim dbParam As IDbDataParameter = kvPair.Value
                ' A DictionaryEntry target writes through reflection to the non-public instance
                ' field named by de.Value on the object de.Key. Any other target is treated as a
                ' variable name and set without type conversion.
                If TypeOf key.Value Is DictionaryEntry Then
                    Dim de As DictionaryEntry = CType(key.Value, DictionaryEntry)
                    Dim deKey = de.Key
                    Dim pi As FieldInfo = deKey.GetType().GetField(Convert.ToString(de.Value), BindingFlags.NonPublic Or BindingFlags.Instance)
                    pi.SetValue(de.Key, dbParam.Value)
                Else
                    Dim varName As String = key.Value.ToString()
                    SetVariable(CType(vars, VariableDispenser), varName, dbParam.Value)
                End If
            Next
        End If

        ' A row read from the reader takes priority. Otherwise the IDataParameter-marked parameter
        ' wins, then the return value, and only then the ExecuteScalar result. With colIdx 0 and a
        ' ReturnValue parameter, the return value replaces the scalar.
        If readerHasRow Then
            Return ret
        End If

        If paramValParam IsNot Nothing Then
            ' Make sure paramValParam is the first condition (since InputOutput will pick up both paramValParam and paramReturnVal
            ret = paramValParam.Value
        ElseIf paramReturnVal IsNot Nothing Then
            ret = paramReturnVal.Value
        End If

        Return ret
    End Function

    Public Shared Function GetVariable(vars As Microsoft.SqlServer.Dts.Runtime.Wrapper.IDTSVariableDispenser100, varName As String) As Object
        Dim v As Microsoft.SqlServer.Dts.Runtime.Wrapper.IDTSVariables100 = Nothing
        Try
            ' This overload works on the native IDTSVariableDispenser100 interface and reads the
            ' first entry of the locked collection. The Finally block releases the read lock.
            vars.LockOneForRead(varName, v)
            Return v(0).Value
        Finally
            v.Unlock()
        End Try
    End Function

    Public Shared Function SetVariable(vars As Microsoft.SqlServer.Dts.Runtime.Wrapper.IDTSVariableDispenser100, varName As String, value As Object) As Object
        Dim v As Microsoft.SqlServer.Dts.Runtime.Wrapper.IDTSVariables100 = Nothing
        Try
            vars.LockOneForWrite(varName, v)
            Dim var As Object
            Try
                ' Converts to the runtime type of the variable's current value. If that fails,
                ' including when the current value is Nothing and GetType throws, the raw value is
                ' stored instead. For an Int32 variable, "42" stores 42, while "abc" is stored as
                ' the string.
                var = Convert.ChangeType(value, v(0).Value.[GetType]())
            Catch ex As Exception
                var = value
            End Try
            v(0).Value = var
        Finally
            v.Unlock()
        End Try

        ' Returns the value the caller passed in, not the converted value that was stored.
        Return value
    End Function

    Public Shared Function GetSoapResponseXml(url As String, headers As WebHeaderCollection, soapMessage As String) As XmlDocument
        Dim xDoc As New XmlDocument()
        xDoc.XmlResolver = Nothing
        Dim wr As WebRequest = WebRequest.Create(url)
        ' The request starts as a GET. A non-empty SOAP message switches it to a POST with a SOAP
        ' 1.2 content type. The timeout of 180000 ms is three minutes.
        wr.Method = "GET"
        wr.Timeout = 180000
        If headers IsNot Nothing Then
            ' Headers and content type have to be set before GetRequestStream. Once the request
            ' stream is opened, WebRequest no longer accepts header changes.
            wr.Headers.Add(headers)
        End If
        If Not [String].IsNullOrEmpty(soapMessage) Then
            wr.Method = "POST"
            wr.ContentType = "application/soap+xml; charset=UTF-8"
            ' The body is written and the stream closed before GetResponse is called, so the whole
            ' message is sent before the response is awaited.
            Using stream As Stream = wr.GetRequestStream()
                Dim body As [Byte]() = Encoding.UTF8.GetBytes(soapMessage)
                stream.Write(body, 0, body.Length)
            End Using
        End If
        Using resp As WebResponse = wr.GetResponse()
            xDoc.Load(resp.GetResponseStream())
        End Using
        Return xDoc
    End Function

    Public Shared Function AddFormattingToXml(doc As XmlDocument) As String
        ' The inner Using disposes the XmlWriter, which flushes everything into the StringWriter
        ' before sw.ToString() reads it. Reading the text inside the inner block could return
        ' partial output.
        Using sw As New StringWriter(System.Globalization.CultureInfo.InvariantCulture)
            Using xw As XmlWriter = XmlWriter.Create(sw, GetDefaultXmlSettings())
                doc.Save(xw)
            End Using
            Return sw.ToString()
        End Using
    End Function

    Public Shared Function GetDefaultXmlSettings() As XmlWriterSettings
        ' Used by AddFormattingToXml: the output is indented and has no leading XML declaration.
        Dim settings As New XmlWriterSettings()
        settings.OmitXmlDeclaration = True
        settings.Indent = True
        Return settings
    End Function


    Public Shared Function ExecuteQuery(conn As ConnectionManager, returnValue As Boolean, sql As String, Optional ByVal defaultValue As Object = Nothing) As Object
        ' The connection comes from GetConnectionFromConnectionManager. It is opened when closed
        ' and left open afterwards.
        Dim dbconn As DbConnection = GetConnectionFromConnectionManager(conn)
        If dbconn.State = ConnectionState.Closed Then
            dbconn.Open()
        End If
        Dim cmd As DbCommand = dbconn.CreateCommand()
        cmd.CommandText = sql
        Dim val As Object
        If returnValue Then
            ' The default is applied only when ExecuteScalar returns Nothing, which happens when
            ' there is no row. A row whose value is NULL yields DBNull.Value, and that is returned
            ' as is.
            If defaultValue Is Nothing Then
                val = cmd.ExecuteScalar()
            Else
                Dim tempVal As Object = cmd.ExecuteScalar()
                If tempVal Is Nothing Then
                    val = defaultValue
                Else
                    val = tempVal
                End If
            End If
        Else
            val = cmd.ExecuteNonQuery()
        End If
        Return val
    End Function
    ''' <summary>
    ''' The database connection behind a connection manager: what an ADO.NET (or SQLMOBILE) manager
    ''' acquires, or the OLE DB connection that any other database manager opens for its schema.
    ''' Returns Nothing for a manager that holds no database connection.
    ''' </summary>
    Public Shared Function GetConnectionFromConnectionManager(manager As ConnectionManager) As DbConnection
        If manager Is Nothing Then
            Return Nothing
        End If
        ' "ADO" is matched as a case-sensitive substring of the creation name. "SQLMOBILE" must
        ' match exactly. For these managers, AcquireConnection already returns a DbConnection.
        If manager.CreationName.Contains("ADO") OrElse manager.CreationName.Equals("SQLMOBILE", StringComparison.Ordinal) Then
            Return TryCast(manager.AcquireConnection(Nothing), DbConnection)
        End If
        Dim parameters As IDTSConnectionManagerDatabaseParameters100 = TryCast(manager.InnerObject, IDTSConnectionManagerDatabaseParameters100)
        If parameters Is Nothing Then
            Return Nothing
        End If
        ' Any other manager must expose the database-parameters interface. Its schema connection
        ' is accepted only when it is an OleDbConnection, and otherwise Nothing is returned.
        Return TryCast(parameters.GetConnectionForSchema(), OleDbConnection)
    End Function
End Class
