Imports System.Text
Imports System.Runtime.Serialization
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports ZENMEFEN.ExpressionEngine.Enums

Partial Public Class SharedMethods
    Public Const TYPE_SUFFIX As String = ""
    Private Const OLEDB As String = "OleDb"

    ' Used when loading/saving values to the repository database table
    Private Const REPO_TABLE_NAME As String = "SSISOpsSavedValues" ' Table name
    Private Const REPO_COLNAME_KEY As String = "Key" ' Primary key column name
    Private Const REPO_COLNAME_VALUE As String = "Value" ' Value column name
    Private Const REPO_COLNAME_LASTSAVEDON As String = "LastSavedOn" ' Timestamp column (set current time when insert/update called). Optional. Specify as "" if not needed.

    ''' <summary>
    ''' Captured once, when the class is first used.
    ''' </summary>
    Private Shared DefaultCodePage As Integer = System.Text.Encoding.Default.CodePage

    Public Shared ReadOnly Property SSISVersion As enumSQLVersion
        Get
            ' Always Sql2008. Nothing is detected at run time.
            Return ZENMEFEN.ExpressionEngine.Enums.enumSQLVersion.Sql2008
        End Get
    End Property

    ''' <summary>
    ''' This method combines component connections, catch all components or those that dont properly set, their default runtime connection becomes either the first connection or the package connection
    ''' </summary>
    ''' <param name="mConnections"></param>
    ''' <param name="mComponentMeta"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetConnectionList(mConnections As Microsoft.SqlServer.Dts.Runtime.Connections, mComponentMeta As IDTSComponentMetaData100) As List(Of Microsoft.SqlServer.Dts.Runtime.ConnectionManager)
        Dim myConnections As New List(Of Microsoft.SqlServer.Dts.Runtime.ConnectionManager)

        ' When package connections are present they are returned in full, and the component's
        ' runtime connections are ignored.
        If Not mConnections Is Nothing AndAlso mConnections.Count > 0 Then

            Dim myEnum As ConnectionEnumerator = mConnections.GetEnumerator
            While myEnum.MoveNext
                Dim myconn As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = myEnum.Current
                myConnections.Add(myconn)
            End While

            Return myConnections

        ElseIf Not mComponentMeta Is Nothing Then

            ' Used only when no package connections were passed. Entries whose manager
            ' resolves to Nothing are left out, and with neither source the list is empty.
            For Each runtimeConnection As IDTSRuntimeConnection100 In mComponentMeta.RuntimeConnectionCollection
                Dim connMgr As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = GetConnectionManagerFromRuntimeConnection(runtimeConnection.Name, mComponentMeta)
                If Not connMgr Is Nothing Then
                    myConnections.Add(connMgr)
                End If
            Next

        End If

        Return myConnections
    End Function

    ''' <summary>
    ''' Retrieves the connection manager from the runtime connection
    ''' </summary>
    ''' <param name="runtimeConnectionName">Name of the runtime connection</param>
    ''' <param name="metaData"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetConnectionManagerFromRuntimeConnection(ByVal runtimeConnectionName As Object, ByVal metaData As IDTSComponentMetaData100) As Microsoft.SqlServer.Dts.Runtime.ConnectionManager
        Dim ConnectionManager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = Nothing
        ' Throws rather than returning Nothing when the collection yields no runtime
        ' connection for that name.
        If Not metaData.RuntimeConnectionCollection.Item(runtimeConnectionName) Is Nothing Then
            ' The runtime connection holds the wrapper interface, and GetWrapper turns it back
            ' into a managed ConnectionManager.
            ConnectionManager = Microsoft.SqlServer.Dts.Runtime.DtsConvert.GetWrapper(metaData.RuntimeConnectionCollection.Item(runtimeConnectionName).ConnectionManager)
        Else
            Throw New Exception("No runtime connection was found")
        End If
        Return ConnectionManager
    End Function

    ''' <summary>
    ''' Saves the connection manager reference to runtime connection so a combobox can be populated
    ''' </summary>
    ''' <param name="manager"></param>
    ''' <param name="nameOfRuntimeConnection"></param>
    ''' <param name="metaData"></param>
    ''' <remarks></remarks>
    Public Shared Sub SaveConnectionManager(ByVal manager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, ByVal nameOfRuntimeConnection As Object, ByVal metaData As IDTSComponentMetaData100)
        ' A Nothing manager leaves the runtime connection unchanged.
        If Not manager Is Nothing Then
            ' Both the manager interface and its ID are stored on the runtime connection.
            metaData.RuntimeConnectionCollection.Item(nameOfRuntimeConnection).ConnectionManager = Microsoft.SqlServer.Dts.Runtime.DtsConvert.GetExtendedInterface(manager)
            metaData.RuntimeConnectionCollection.Item(nameOfRuntimeConnection).ConnectionManagerID = manager.ID
        End If
    End Sub

    ''' <summary>
    ''' Given an input column name looks for it going upstream
    ''' </summary>
    ''' <param name="ComponentMetaData"></param>
    ''' <param name="colName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FindUpstreamVirtualInputColumnByName(ComponentMetaData As IDTSComponentMetaData100, colName As String) As IDTSVirtualInputColumn100

        ' Only the first input is searched.
        Dim virtualInput As IDTSVirtualInput100 = ComponentMetaData.InputCollection(0).GetVirtualInput

        For Each vic As IDTSVirtualInputColumn100 In virtualInput.VirtualInputColumnCollection
            If vic.Name = colName Then
                Return vic
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Creates a custom property in the component meta's <see cref="IDTSCustomPropertyCollection100" /> if one with the same name does not already exist
    ''' </summary>
    ''' <param name="ComponentMetaData">The <see cref="IDTSComponentMetaData100"/> component meta data.</param>
    ''' <param name="customPropertyName">Name of the custom property. If one with the same name otherwise exists in the collection, then it is returned.</param>
    ''' <param name="description">The description. Shows as tooltip to the user inside SSIS Designer.</param>
    ''' <param name="defaultValue">The default value of the property.</param>
    ''' <param name="typeconverter">Specify any special UITypeEditor if needed.</param>
    ''' <param name="showinexpressionlist">Whether to show in the Expression Properties ellipsis editor</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CreateCustomProperty(ByRef ComponentMetaData As IDTSComponentMetaData100, ByVal customPropertyName As String, ByVal description As String, Optional ByVal defaultValue As Object = "", Optional typeconverter As String = "", Optional showinexpressionlist As Boolean = True) As IDTSCustomProperty100
        Return CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, customPropertyName, description, defaultValue, typeconverter, showinexpressionlist)
    End Function

    ''' <summary>
    ''' Finds and returns the custom property with the specified name from the <see cref="IDTSCustomPropertyCollection100"/> if exists. Else returns Nothing.
    ''' </summary>
    ''' <param name="CustomPropertyCollection">The collection of custom properties to search in.</param>
    ''' <param name="customPropertyName">The name of the custom property to find.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetCustomPropertyInCollection(ByRef CustomPropertyCollection As IDTSCustomPropertyCollection100, ByVal customPropertyName As String) As IDTSCustomProperty100
        For Each customProperty As IDTSCustomProperty100 In CustomPropertyCollection
            If customProperty.Name = customPropertyName Then
                Return customProperty
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Get the custom property value from the collection of properties passed. This method is similar to GetProperty() except the property is direct from custom property collection.
    ''' </summary>
    ''' <param name="CustomPropertyCollection">The collection of custom properties.</param>
    ''' <param name="customPropertyName">Name of the custom property to find.</param>
    ''' <param name="defaultValueIfNotFound">Return this value if the custom property is not found.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetCustomPropertyValueInCollection(ByRef CustomPropertyCollection As IDTSCustomPropertyCollection100, ByVal customPropertyName As String, ByVal defaultValueIfNotFound As Object) As Object
        For Each customProperty As IDTSCustomProperty100 In CustomPropertyCollection
            If customProperty.Name = customPropertyName Then
                Return customProperty.Value
            End If
        Next

        Return defaultValueIfNotFound
    End Function

    ''' <summary>
    ''' Creates a custom property in the specified <see cref="IDTSCustomPropertyCollection100" /> if one with the same name does not already exist
    ''' </summary>
    ''' <param name="CustomPropertyCollection"></param>
    ''' <param name="customPropertyName">Name of the custom property</param>
    ''' <param name="description">Description of the custom property as viewed in SSIS Designer</param>
    ''' <param name="defaultValue">Default value of the property. If not specified, is empty string.</param>
    ''' <param name="typeconverter">Specify any special UITypeEditor if needed.</param>
    ''' <param name="showinexpressionlist">Whether to show in the Expression Properties ellipsis editor</param>
    ''' <remarks></remarks>
    Public Shared Function CreateCustomPropertyInCollection(ByRef CustomPropertyCollection As IDTSCustomPropertyCollection100, ByVal customPropertyName As String, ByVal description As String, Optional ByVal defaultValue As Object = "", Optional typeconverter As String = "", Optional showinexpressionlist As Boolean = True, Optional ContainsID As Boolean = False) As IDTSCustomProperty100
        Dim property1 As IDTSCustomProperty100 = GetCustomPropertyInCollection(CustomPropertyCollection, customPropertyName)

        ' An existing property is returned untouched. The description, default, type
        ' converter, expression flag and ContainsID passed in are then ignored.
        If Not property1 Is Nothing Then
            Return property1
        Else
            Dim customProperty As IDTSCustomProperty100 = CustomPropertyCollection.[New]()
            customProperty.Name = customPropertyName

            ' Only this property name is created with EncryptionRequired set.
            If customProperty.Name = "DataFlowNuggetPackagePassword" Then
                customProperty.EncryptionRequired = True
            End If

            customProperty.Description = description
            customProperty.Value = defaultValue

            If Not String.IsNullOrEmpty(typeconverter) Then
                customProperty.TypeConverter = typeconverter
            End If

            ' When False, ExpressionType is left at the value the new property starts with.
            If showinexpressionlist Then
                customProperty.ExpressionType = DTSCustomPropertyExpressionType.CPET_NOTIFY
            End If
            customProperty.ContainsID = ContainsID

            Return customProperty
        End If
    End Function

    ''' <summary>
    ''' Finds and returns the external column with name specified in the collection of external columns, if exists. Else returns NULL.
    ''' </summary>
    ''' <param name="externalColumns">The external columns</param>
    ''' <param name="columnName">The external column name to find</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetExternalColumnByName(ByVal externalColumns As IDTSExternalMetadataColumnCollection100, columnName As String) As IDTSExternalMetadataColumn100
        For Each externalColumn As IDTSExternalMetadataColumn100 In externalColumns
            ' The comparison ignores case and the first match wins.
            If String.Compare(externalColumn.Name, columnName, True) = 0 Then
                Return externalColumn
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Finds and returns the input column on index 0 with name specified in the collection of input columns, if exists. Else returns NULL.
    ''' </summary>
    ''' <param name="componentMetaData">The <see cref="IDTSComponentMetaData100"/> component meta data.</param>
    ''' <param name="columnName">Name of the column to find.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetInputColumnByName(ByVal componentMetaData As IDTSComponentMetaData100, columnName As String) As IDTSInputColumn100
        For Each inputColumn As IDTSInputColumn100 In componentMetaData.InputCollection(0).InputColumnCollection
            ' The comparison ignores case and the first match wins.
            If String.Compare(inputColumn.Name, columnName, True) = 0 Then
                Return inputColumn
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Post an error in the SSIS log and fire an error event
    ''' </summary>
    ''' <param name="componentMetaData"></param>
    ''' <param name="message"></param>
    ''' <remarks></remarks>
    <CLSCompliant(False)>
    Public Shared Sub PostError(ByVal componentMetaData As IDTSComponentMetaData100, ByVal message As String)
        ' This overload discards cancel. Use the ByRef overload to read it.
        Dim cancel As Boolean
        componentMetaData.FireError(0, componentMetaData.Name, message, "", 0, cancel)
    End Sub

    ''' <summary>
    ''' Post an error in the SSIS log and fire an error event
    ''' </summary>
    ''' <param name="componentMetaData"></param>
    ''' <param name="message"></param>
    ''' <remarks></remarks>
    <CLSCompliant(False)>
    Public Shared Sub PostError(ByVal componentMetaData As IDTSComponentMetaData100, ByVal message As String, ByRef cancel As Boolean)
        componentMetaData.FireError(0, componentMetaData.Name, message, "", 0, cancel)
    End Sub

    ''' <summary>
    ''' Prevents a component's <see cref="IDTSInput100 "/>, either an input or output, from being deleted from inside the SSIS designer
    ''' </summary>
    ''' <param name="componentMetaData"></param>
    ''' <remarks></remarks>
    <CLSCompliant(False)>
    Public Shared Sub PreventDeleteInput(ByVal componentMetaData As IDTSComponentMetaData100)
        ' The error is fired first so the message reaches the designer. The throw then aborts
        ' the edit with this HResult.
        PostError(componentMetaData, "Component does not support deleting inputs")
        Throw New PipelineComponentHResultException(&HC0208010) ' -1071611888 decimal equivalent
    End Sub

    ''' <summary>
    ''' Prevents a component's <see cref="IDTSOutput100 "/>, either an input or output, from being deleted from inside the SSIS designer
    ''' </summary>
    ''' <param name="componentMetaData"></param>
    ''' <remarks></remarks>
    <CLSCompliant(False)>
    Public Shared Sub PreventDeleteOutput(ByVal componentMetaData As IDTSComponentMetaData100)
        PostError(componentMetaData, "Component does not support deleting outputs")
        Throw New PipelineComponentHResultException(&HC0208011) ' -1071611887 decimal equivalent
    End Sub

    ''' <summary>
    ''' Prevents a component's <see cref="IDTSOutputColumn100 "/>, from being deleted from inside the SSIS designer
    ''' </summary>
    ''' <param name="componentMetaData"></param>
    ''' <remarks></remarks>
    <CLSCompliant(False)>
    Public Shared Sub PreventDeleteOutputColumn(ByVal componentMetaData As IDTSComponentMetaData100)
        PostError(componentMetaData, "Component does not support deleting output columns")
        Throw New PipelineComponentHResultException(&HC0208011) ' -1071611887 decimal equivalent
    End Sub

    <CLSCompliant(False)>
    Public Shared Function PreventInsertExternalMetadataColumnAt(componentMetaData As IDTSComponentMetaData100) As IDTSExternalMetadataColumn100
        PostError(componentMetaData, "No modifications to external metadata are permitted.")
        Throw New PipelineComponentHResultException(&HC0208019) ' -1071611879 decimal equivalent
    End Function

    ''' <summary>
    ''' Prevents a component's <see cref="IDTSInput100 "/>, either an input or output, from being inserted from inside the SSIS designer
    ''' </summary>
    ''' <param name="componentMetaData"></param>
    ''' <remarks></remarks>
    <CLSCompliant(False)>
    Public Shared Function PreventInsertInput(ByVal componentMetaData As IDTSComponentMetaData100) As IDTSInput100
        PostError(componentMetaData, "Component does not allow input insertion")
        Throw New PipelineComponentHResultException(&HC020800E) ' -1071611890 decimal equivalent
    End Function

    ''' <summary>
    ''' Prevents a component's <see cref="IDTSOutput100 "/>, either an input or output, from being inserted from inside the SSIS designer
    ''' </summary>
    ''' <param name="componentMetaData"></param>
    ''' <remarks></remarks>
    <CLSCompliant(False)>
    Public Shared Function PreventInsertOutput(ByVal componentMetaData As IDTSComponentMetaData100) As IDTSOutput100
        PostError(componentMetaData, "Component does not allow ouput insertion")
        Throw New PipelineComponentHResultException(&HC020800F) ' -1071611889 decimal equivalent
    End Function

    ''' <summary>
    ''' Prevents a component's <see cref="IDTSOutputColumn100 "/>, either an input or output, from being inserted from inside the SSIS designer
    ''' </summary>
    ''' <param name="componentMetaData"></param>
    ''' <remarks></remarks>
    <CLSCompliant(False)>
    Public Shared Function PreventInsertOutputColumnAt(ByVal componentMetaData As IDTSComponentMetaData100) As IDTSOutputColumn100
        PostError(componentMetaData, "Component does not support output column insertions")
        Throw New PipelineComponentHResultException(&HC0208019) ' -1071611879 decimal equivalent
    End Function

    ''' <summary>
    ''' Prevents a component's <see cref="IDTSInputColumn100 "/>, either an input or output, from being deleted from inside the SSIS designer
    ''' </summary>
    ''' <param name="componentMetaData"></param>
    ''' <remarks></remarks>
    <CLSCompliant(False)>
    Public Shared Sub PreventOnDeletingInputColumn(ByVal componentMetaData As IDTSComponentMetaData100)
        PostError(componentMetaData, "Component does not support deletion of input columns")
        Throw New PipelineComponentHResultException(&HC0208011) ' -1071611887 decimal equivalent
    End Sub

    ''' <summary>
    ''' Returns an instance of a <see cref="Global.System.Data.Common.DbDataAdapter">DbDataAdapter.</see> Does not set select command.
    ''' </summary>
    ''' <param name="cm">The connection manager.</param>
    ''' <param name="cmd">The <see cref="Global.System.Data.Common.DbCommand">DbCommand.</see></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetDataAdapter(ByVal cm As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, ByVal cmd As Global.System.Data.Common.DbCommand) As Global.System.Data.Common.DbDataAdapter

        ' Any CreationName containing OLEDB, in any case, selects OleDb. All others are
        ' treated as SqlClient, and cmd must be of the matching command type or DirectCast
        ' throws.
        If cm.CreationName.ToUpper.Contains(OLEDB.ToUpper) Then
            Return New Global.System.Data.OleDb.OleDbDataAdapter(DirectCast(cmd, Global.System.Data.OleDb.OleDbCommand))
        Else
            Return New Global.System.Data.SqlClient.SqlDataAdapter(DirectCast(cmd, Global.System.Data.SqlClient.SqlCommand))
        End If

    End Function

    ''' <summary>
    ''' Returns TRUE if running in the design environment
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function IsRunningInDesignMode() As Boolean
        ' If we are in design mode we return True 
        Dim p As String = Process.GetCurrentProcess.ProcessName.ToUpper

        ' Process names come without .exe and are upper-cased above. The first two must match
        ' exactly; the rest only need to appear as substrings.
        Return p = "DTSDEBUGHOST" OrElse _
                p = "DEVENV" OrElse _
                p.Contains("GARBENIX.WORKBENCH") OrElse _
                p.Contains("GARBENIX.SSISUNIT") OrElse _
                p.Contains("SSISUNITTESTRUNNER")
    End Function

    ''' <summary>
    ''' Checks whether .NET 4.5 Framework is installed or not
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsNet45Installed() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Checks if a given email address is valid or not
    ''' </summary>
    ''' <returns>If false, the invalid email address in question is provided via the second parameter in output.</returns>
    ''' <remarks></remarks>
    Public Shared Function IsValidEmailAddress(ByVal emailAddress As String, ByRef invalidAddress As String) As Boolean
        ' Null or empty returns False without touching invalidAddress.
        If String.IsNullOrEmpty(emailAddress) Then

            Return False

        Else
            ' The pattern is not anchored, so an entry passes when any part of it matches. The
            ' last domain part is 2 to 4 letters or 1 to 3 digits, and an optional display
            ' name may precede the address in angle brackets.
            Dim re As New Regex("(([\w\s]+)<)?(([a-zA-Z0-9_\-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([a-zA-Z0-9\-]+\.)" & _
                    "+))([a-zA-Z]{2,4}|[0-9]{1,3}))([>]?)")

            ' Allowable formats:
            ' ""
            ' "test@test.com"
            ' "test@test.com; test2@test.com"
            ' "test@test.com; Firstname Lastname <name@somedomain.com>"
            ' "Firstname Lastname <name@somedomain.com>; othername@domain.com"
            If emailAddress.Contains(";") Then

                ' Blank entries, such as the one after a trailing semicolon, are skipped. The
                ' first failing entry is returned untrimmed.
                For Each emailPart As String In emailAddress.Split(";"c)
                    ' If empty, skip
                    If Trim(emailPart).Length = 0 Then Continue For

                    If Not re.IsMatch(Trim(emailPart)) Then
                        invalidAddress = emailPart
                        Return False
                    End If
                Next

                Return True

            Else
                ' This is set before the test, so on success it still holds the address. Read
                ' it only when the result is False.
                invalidAddress = emailAddress

                Return re.IsMatch(Trim(emailAddress))

            End If

        End If

    End Function

    ''' <summary>
    ''' Returns a <see cref="Global.System.Data.Common.DbCommand">DbCommand</see> based on the specified connection manager.
    ''' </summary>
    ''' <param name="cm">Connection manager</param>
    ''' <param name="sql">The SQL to use with the command</param>
    ''' <param name="connection">The <see cref="Global.System.Data.Common.DbConnection">DbConnection.</see></param>
    ''' <param name="commandTimeout">How long the </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetCommand(ByVal cm As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, ByVal sql As String, ByVal connection As Global.System.Data.Common.DbConnection, Optional ByVal commandTimeout As Integer = Nothing) As Global.System.Data.Common.DbCommand
        Return GetCommand(cm.CreationName, sql, connection, commandTimeout)
    End Function

    ''' <summary>
    ''' Returns a <see cref="Global.System.Data.Common.DbCommand">DbCommand</see> based on the specified connection manager.
    ''' </summary>
    ''' <param name="creationName">The CreationName of <see cref="ConnectionManager">ConnectionManager.</see></param>
    ''' <param name="sql">The SQL to use with the command</param>
    ''' <param name="connection">The <see cref="Global.System.Data.Common.DbConnection">DbConnection.</see></param>
    ''' <param name="commandTimeout">How long the </param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetCommand(ByVal creationName As String, ByVal sql As String, ByVal connection As Global.System.Data.Common.DbConnection, Optional ByVal commandTimeout As Integer = Nothing) As Global.System.Data.Common.DbCommand
        Dim cmd = connection.CreateCommand
        cmd.CommandText = sql
        ' commandTimeout defaults to 0, which ADO.NET treats as no time limit.
        cmd.CommandTimeout = commandTimeout

        Return cmd
    End Function


    ''' <summary>
    ''' Returns a strongly typed instance of a command parameter based on the connection manager and the specified data type
    ''' </summary>
    ''' <param name="cm"></param>
    ''' <param name="parameterName"></param>
    ''' <param name="sqlType"></param>
    ''' <param name="size"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetCommandParameter(ByVal cm As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, ByVal parameterName As String, ByVal sqlType As Integer, ByVal size As Integer) As Global.System.Data.Common.DbParameter
        Dim parameter As Global.System.Data.Common.DbParameter

        ' sqlType is cast to OleDbType or SqlDbType depending on the provider. The same number
        ' means different types in the two enums, so the caller must pass a value from the
        ' matching one.
        If cm.CreationName.ToUpper.Contains(OLEDB.ToUpper) Then
            parameter = New Global.System.Data.OleDb.OleDbParameter(parameterName, CType(sqlType, Global.System.Data.OleDb.OleDbType), size)
        Else
            parameter = New Global.System.Data.SqlClient.SqlParameter(parameterName, CType(sqlType, Global.System.Data.SqlDbType), size)
        End If

        Return parameter
    End Function

    ''' <summary>
    ''' Returns a strongly typed instance of a command parameter based on the connection manager
    ''' </summary>
    ''' <param name="cm"></param>
    ''' <param name="parameterName"></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetCommandParameter(ByVal cm As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, ByVal parameterName As String, ByVal value As Object) As Global.System.Data.Common.DbParameter
        Dim parameter As Global.System.Data.Common.DbParameter

        If cm.CreationName.ToUpper.Contains(OLEDB.ToUpper) Then
            ' The provider infers the parameter type from value.
            parameter = New Global.System.Data.OleDb.OleDbParameter(parameterName, value)
        Else
            parameter = New Global.System.Data.SqlClient.SqlParameter(parameterName, value)
        End If

        Return parameter
    End Function

    Public Shared Sub SetValue(taskHost As TaskHost, name As String, value As Object)
        taskHost.Properties(name).SetValue(taskHost, value)
    End Sub

    ''' <summary>
    ''' Returns string value of a custom property from a <see cref="Microsoft.SqlServer.Dts.Runtime.TaskHost">TaskHost</see>'s properties.
    ''' Returns empty string if no such property found.
    ''' </summary>
    ''' <param name="taskHost">The <see cref="Microsoft.SqlServer.Dts.Runtime.TaskHost">TaskHost</see> sent by the loadexternal task method.</param>
    ''' <param name="name">The name of the custom property.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetStringProperty(taskHost As TaskHost, name As String) As String
        ' Any failure, including a property whose value is Nothing, yields String.Empty rather
        ' than an exception.
        Try
            If taskHost.Properties.Contains(name) Then
                Return taskHost.Properties(name).GetValue(taskHost).ToString
            End If
        Catch
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Gets the default code page of the client this is running on
    ''' </summary>
    ''' <returns>Default code page</returns>
    Public Shared Function GetDefaultCodePage() As Integer
        Return DefaultCodePage
    End Function

    Public Shared Function GetComponentStringProperty(mMetaData As IDTSComponentMetaData100, name As String) As String
        Return Convert.ToString(mMetaData.CustomPropertyCollection(name).Value)
    End Function

    Public Shared Function GetComponentPropertyValueSafe(mMetaData As IDTSComponentMetaData100, name As String, Optional defaultValue As Object = Nothing) As Object
        ' Scans by name first so a missing property returns defaultValue instead of reaching
        ' the indexer.
        For Each pr As IDTSCustomProperty100 In mMetaData.CustomPropertyCollection
            If pr.Name = name Then
                Return mMetaData.CustomPropertyCollection(name).Value
            End If
        Next
        Return defaultValue
    End Function

    Public Shared Function GetComponentProperty(mMetaData As IDTSComponentMetaData100, name As String) As IDTSCustomProperty100
        Return mMetaData.CustomPropertyCollection(name)
    End Function

    Public Shared Function GetTaskPropertySafe(taskHost As TaskHost, name As String) As Object
        ' Nothing is returned both for a missing property and for one whose value is Nothing.
        If taskHost.Properties.Contains(name) Then
            Return taskHost.Properties(name).GetValue(taskHost)
        End If
        Return Nothing
    End Function

    Public Shared Function GetProperty(taskHost As TaskHost, name As String) As Object
        Return taskHost.Properties(name).GetValue(taskHost)
    End Function

    ''' <summary>
    ''' Returns the variable name for the TaskProperty name specified. Throws error if property dosent exists or isnt a variable.
    ''' </summary>
    ''' <param name="taskHost"></param>
    ''' <param name="name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetVariableName(taskHost As TaskHost, name As String) As Object
        ' Returns the value of the task property found under name, which holds the variable name.
        Return taskHost.Properties(name).GetValue(taskHost)
    End Function

    Public Shared Function GetBoolProperty(taskHost As TaskHost, name As String) As Boolean
        ' Convert.ToBoolean maps Nothing to False, accepts only True or False as text, and
        ' treats any nonzero number as True.
        Return Convert.ToBoolean(GetProperty(taskHost, name))
    End Function

    Public Shared Function GetPlaceholdersValidationMessages(ByVal message As String, ByVal variables As Variables) As List(Of String)
        Dim validationMessages As New List(Of String)

        For Each placeholder As DictionaryEntry In GetPlaceHolders(message)
            ' One message is added per distinct placeholder name missing from the collection.
            ' Duplicates were already collapsed by GetPlaceHolders.
            If Not variables.Contains(placeholder.Key) Then
                validationMessages.Add(String.Format("Variable {0} is used as placeholder but not found in the variable collection. Make sure its spelled correctly and exists in the package or task variable collection (NOTE: variable names are case-sensetive).", placeholder.Key))
            End If
        Next

        Return validationMessages
    End Function

    ''' <summary>
    ''' Returns a hashtable of variables and their formatters, if formatting has been specified, in the message
    ''' </summary>
    ''' <param name="message"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetPlaceHolders(message As String) As Hashtable
        Dim dict As New Hashtable

        ' Unlike the pattern in ReplaceVariablesInMessage, this one has no $. Names containing
        ' $ are therefore neither returned nor validated, and a name without :: is not a
        ' placeholder at all.
        Dim re As New Regex("\{\{([a-zA-Z0-9_]+::[a-zA-Z0-9_]+)(,[a-zA-Z0-9]+)?\}\}")
        Dim matches As MatchCollection = re.Matches(message)

        For Each m As Match In matches
            Dim variableName As String = m.Groups(1).Value
            Dim variableFormatter As String = m.Groups(2).Value

            ' The first occurrence wins. For "{{User::A,N2}} {{User::A}}" the table holds
            ' User::A with the value ",N2", leading comma included.
            If Not dict.ContainsKey(variableName) Then
                dict.Add(variableName, variableFormatter)
            End If
        Next

        Return dict
    End Function

    ''' <summary>
    ''' Replace any variables specified like {{VariableName}} inside message and replace it with variable value
    ''' </summary>
    ''' <param name="message">The message for which variables need to be replaced</param>
    ''' <param name="variables">The variable dispenser</param>
    ''' <returns>Updated message</returns>
    ''' <remarks>Supports placeholder formatting</remarks>
    Public Shared Function ReplaceVariablesInMessage(ByVal message As String, ByVal variables As VariableDispenser) As String
        ' Matches {{Namespace::Name}} or {{Namespace::Name,Format}}. The name part may contain
        ' $, and the format is letters and digits only.
        Dim re As New Regex("\{\{([\$a-zA-Z0-9_]+::[a-zA-Z0-9_]+)(,[a-zA-Z0-9]+)?\}\}")
        Dim matches As MatchCollection = re.Matches(message)

        For Each m As Match In matches
            Dim variableName As String = m.Groups(1).Value
            ' GetVariable throws when the variable does not exist or cannot be locked, so one
            ' unknown placeholder aborts the whole replacement.
            Dim variableValue As String = CStr(SharedMethods.GetVariable(variables, variableName))
            Dim variableFormatter As String = String.Empty

            ' An unmatched group yields an empty string, never Nothing, so the length test
            ' below decides the branch.
            If Not m.Groups(2).Value Is Nothing Then
                variableFormatter = m.Groups(2).Value.ToString().Replace(",", "")
            End If

            ' The placeholder text is used as a regex pattern. Its braces are not valid
            ' quantifiers and stay literal, but $ would mean end of line, so it is escaped.
            ' Regex.Replace replaces every copy at once, so a repeated placeholder is looked
            ' up again and finds nothing left to replace.
            If variableFormatter.Length = 0 Then
                ' Case - No formatter specified... use string specified directly
                If String.IsNullOrEmpty(variableValue) Then
                    variableValue = "" ' Replace null with empty string
                End If

                ' Replace the placeholder in the message with variable value
                message = Text.RegularExpressions.Regex.Replace(message, m.Value.Replace("$", "\$"), variableValue.Replace("$", "$$"))

            Else
                ' Case - Formatter provided... convert variable value to the right type and do string.format if possible else throw error
                Dim typeCastValue As Object
                ' Builds a composite format such as {0:N2} from {{User::Amount,N2}}. With
                ' value 1234.5 under an en-US culture the text becomes 1,234.50.
                Dim format As String = "{0:" & variableFormatter & "}"

                ' Numbers are tested before dates, so numeric text is formatted as a Double.
                ' Text that is neither numeric nor a date is formatted as a string, which
                ' ignores the format code.
                If IsNumeric(variableValue) Then
                    typeCastValue = Convert.ToDouble(variableValue)
                ElseIf IsDate(variableValue) Then
                    typeCastValue = Convert.ToDateTime(variableValue)
                Else
                    typeCastValue = Convert.ToString(variableValue)
                End If

                ' The original exception is replaced by a FormatException that names the
                ' variable, the value and the formatter.
                Try
                    ' Replace the placeholder in the message with variable value using the formatter
                    message = Text.RegularExpressions.Regex.Replace(message, m.Value.Replace("$", "\$"), String.Format(format, typeCastValue).Replace("$", "$$"))

                Catch ex As Exception
                    Throw New FormatException(String.Format("Could not format variable '{0}' with value '{1}' using formatter '{2}'", variableName, variableValue, variableFormatter))
                End Try

            End If

        Next

        Return message
    End Function

    ''' <summary>
    ''' Replace any variables specified like &lt;@VariableName> inside the sql query 
    ''' </summary>
    ''' <param name="sql"></param>
    ''' <param name="variables"></param>
    ''' <param name="convertDatesToUTC"><para>If this is true then the string representations of any DateTime variables replaced into the SQL will be converted to the UTC format.</para></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ReplaceVariablesInSql(ByVal sql As String, ByVal variables As Variables, Optional ByVal convertDatesToUTC As Boolean = False) As String
        ' Matches <@Namespace::Name> or <@Namespace::Name,flag>. The flag must be true or
        ' false in any case; any other word makes Convert.ToBoolean throw.
        Dim re As New Regex("<@([\$a-zA-Z0-9_]+::[a-zA-Z0-9_]+)(,([a-zA-Z]+))?>")
        Dim matches As MatchCollection = re.Matches(sql)

        For Each m As Match In matches
            Dim variableName As String = m.Groups(1).Value
            Dim variable As Variable = variables.Item(variableName)
            Dim variableValue As String = String.Empty
            Dim doEscaping As Boolean = True

            ' This pattern always has four groups, so the count test always passes. The length
            ' of group 3 decides whether a flag was written.
            If m.Groups.Count > 3 AndAlso m.Groups.Item(3).Value.Length > 0 Then
                doEscaping = Convert.ToBoolean(m.Groups.Item(3).Value)
            End If

            ' Escaping is on by default and doubles single quotes. It does not add the
            ' surrounding quotes, which the SQL text must supply.
            If doEscaping Then
                variableValue = variable.Value.ToString.Replace("'", "''")
            Else
                variableValue = variable.Value.ToString
            End If

            ' DateTime variables are re-parsed from their text and written as
            ' yyyy-MM-ddTHH:mm:ss followed by a literal Z in both branches. Only
            ' convertDatesToUTC shifts the time to UTC first.
            If variable.DataType = TypeCode.DateTime Then
                If convertDatesToUTC Then
                    Dim tmpDate As Date = Convert.ToDateTime(variableValue)
                    tmpDate = tmpDate.ToUniversalTime
                    variableValue = tmpDate.ToString("yyyy-MM-ddTHH:mm:ssZ")
                Else
                    Dim tmpDate As Date = Convert.ToDateTime(variableValue)
                    variableValue = tmpDate.ToString("yyyy-MM-ddTHH:mm:ssZ")
                End If
            End If

            ' The token text is used as a regex pattern, so its $ must be escaped.
            sql = Text.RegularExpressions.Regex.Replace(sql, m.Value.Replace("$", "\$"), variableValue.Replace("$", "$$"))
        Next

        Return sql
    End Function

    Public Shared Function GetVariable(ByVal variables As VariableDispenser, ByVal variableName As String) As Object
        If variables.Contains(variableName) Then
            Dim vars As Variables = Nothing

            variables.LockOneForRead(variableName, vars)

            If Not vars Is Nothing Then
                ' The read lock is released before returning so the variable can be locked
                ' again, also when reading the value throws.
                Try
                    Return vars.Item(variableName).Value
                Finally
                    vars.Unlock()
                End Try
            Else
                Throw New Exception(String.Format("Could not retrieve the value for variable '{0}'", variableName))
            End If
        Else
            Throw New Exception(String.Format("Variable '{0}' does not exist", variableName))
        End If
    End Function

    Public Shared Sub SetVariable(ByVal variables As VariableDispenser, ByVal variableName As String, ByVal value As Object, ByVal converType As Boolean)
        If variables.Contains(variableName) Then
            Dim vars As Variables = Nothing

            Try
                variables.LockOneForWrite(variableName, vars)

                If Not vars Is Nothing Then

                    If converType Then
                        Dim tmpVariable As Variable = vars.Item(variableName)

                        ' Returning inside Try still runs Finally, so the write lock is
                        ' released on this path too.
                        If value Is Nothing Then
                            tmpVariable.Value = Nothing
                            Return
                        End If

                        ' A variable whose DataType is UInt16 receives a Char built from the
                        ' value. All other types go through Convert.ChangeType, which throws
                        ' when the value cannot be converted.
                        If tmpVariable.DataType = TypeCode.UInt16 Then
                            tmpVariable.Value = Convert.ToChar(value)
                        Else
                            tmpVariable.Value = Convert.ChangeType(value, tmpVariable.DataType)
                        End If
                    Else
                        vars.Item(variableName).Value = value
                    End If


                Else
                    Throw New Exception(String.Format("Could not set the value for variable '{0}'", variableName))
                End If
            Finally
                ' This runs on every exit once the lock is taken, including the throws and the
                ' early Return above.
                If Not vars Is Nothing Then vars.Unlock()
            End Try
        Else
            Throw New Exception(String.Format("Variable '{0}' does not exist", variableName))
        End If
    End Sub

    ''' <summary>
    ''' Sets a variable's value in the variable dispenser. Tries to convert data type of value to match variable's data type.
    ''' </summary>
    ''' <param name="variables"></param>
    ''' <param name="variableName"></param>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Shared Sub SetVariable(ByVal variables As VariableDispenser, ByVal variableName As String, ByVal value As Object)
        ' Passes True, so the value is converted to the variable's type before it is
        ' assigned.
        SetVariable(variables, variableName, value, True)
    End Sub


    ''' <summary>
    ''' Validates if a connection manager name is of type FILE or FLATFILE
    ''' </summary>
    ''' <param name="connections"></param>
    ''' <param name="managerName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ValidateFileConnectionManager(ByVal connections As Connections, ByVal managerName As String) As Boolean
        Dim validtypes As String() = New String() {"FILE", "FLATFILE"}

        If Not String.IsNullOrEmpty(managerName) Then
            Dim cnmgr As ConnectionManager = connections(managerName)
            If cnmgr IsNot Nothing Then
                ' CreationName must equal FILE or FLATFILE exactly.
                If Array.Exists(validtypes, Function(value) value = cnmgr.CreationName) Then

                    Return True

                Else
                    Throw New Exception("The selected connection manager " & managerName & " is not of type " & String.Join(" or ", validtypes))
                End If
            Else
                Throw New Exception("Could not find connection manager " & managerName)
            End If
        Else
            Throw New Exception("Local ManagerName is null or empty")
        End If


    End Function

    ''' <summary>
    ''' Validates if a connection manager name is of type FILE or FLATFILE
    ''' </summary>
    ''' <param name="connections"></param>
    ''' <param name="events">If an error posted, the error will go into the event info and not thrown as an exception</param>
    ''' <param name="managerName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ValidateFileConnectionManager(ByVal connections As Connections, ByVal events As IDTSComponentEvents, ByVal managerName As String) As Boolean
        Dim validtypes As String() = New String() {"FILE", "FLATFILE"}

        If Not String.IsNullOrEmpty(managerName) Then
            Dim cnmgr As ConnectionManager = connections(managerName)

            If Not cnmgr Is Nothing Then


                If Array.Exists(validtypes, Function(value) value = cnmgr.CreationName) Then

                    Return True

                Else
                    ' This overload reports problems as information events and returns False
                    ' instead of throwing.
                    events.FireInformation(0, "ValidationConnectionIsFileType", "The selected connection manager " & managerName & " is not of type " & String.Join(" or ", validtypes), "", 0, False)
                End If
            Else
                events.FireInformation(0, "ValidationConnectionIsFileType", "Could not find connection manager " & managerName, "", 0, False)
            End If
        Else
            events.FireInformation(0, "ValidationConnectionIsFileType", "Local ManagerName is null or empty", "", 0, False)
        End If

        Return False

    End Function

    ''' <summary>
    ''' Gets the connection string from the selected file connection manager name
    ''' </summary>
    ''' <param name="connections"></param>
    ''' <param name="managerName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFileConnectionManager(ByVal connections As Connections, ByVal managerName As String) As String
        If ValidateFileConnectionManager(connections, managerName) Then
            ' For FILE and FLATFILE managers, AcquireConnection returns the file path.
            Return connections(managerName).AcquireConnection(Nothing).ToString
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Gets the connection string from the selected file connection manager name
    ''' </summary>
    ''' <param name="connections"></param>
    ''' <param name="managerName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFileConnectionManager(ByVal connections As Connections, ByVal events As IDTSComponentEvents, ByVal managerName As String) As String
        ' Returns Nothing whenever validation fails, after the reason has been fired as an
        ' information event.
        If ValidateFileConnectionManager(connections, events, managerName) Then
            Return connections(managerName).AcquireConnection(Nothing).ToString
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Sets a custom property's value in given collection of custom properties
    ''' </summary>
    ''' <param name="props"></param>
    ''' <param name="name"></param>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Shared Sub SetCustomProperty(ByVal props As IDTSCustomPropertyCollection100, ByVal name As String, ByVal value As Object)
        props(name).Value = value
    End Sub

    ''' <summary>
    ''' Serializes a list of ColumnMapping objects into XML as a string
    ''' </summary>
    ''' <param name="columnMappings"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ConvertMappingsIntoXML(ByVal columnMappings As List(Of ColumnMapping)) As String
        Const XMLROOT As String = "<ColumnMappings>{0}</ColumnMappings>"
        Const XMLNODEFRAGMENT As String = "<Mapping><InputColumn>{0}</InputColumn><DestinationColumn>{1}</DestinationColumn><IsKey>{2}</IsKey><IsDestinationIdentity>{3}</IsDestinationIdentity></Mapping>"
        Dim MyMappingsFragment As New StringBuilder(200)

        For Each mapping As ColumnMapping In columnMappings
            ' Column names are XML-escaped. Booleans are written as True or False, which
            ' ConvertXMLIntoMappings reads back with Convert.ToBoolean.
            MyMappingsFragment.AppendFormat(XMLNODEFRAGMENT,
            Security.SecurityElement.Escape(mapping.InputColumn),
            Security.SecurityElement.Escape(mapping.DestinationColumn),
            mapping.IsKey, mapping.IsDestinationIdentity)
        Next

        ' An empty list yields String.Empty, not an empty root element, and
        ' ConvertXMLIntoMappings returns an empty list for that.
        If Not MyMappingsFragment.Length = 0 Then
            Return String.Format(XMLROOT, MyMappingsFragment.ToString)
        Else
            Return String.Empty
        End If

    End Function

    ''' <summary>
    ''' Deserializes the input column and destination column combination out of XML as a list of ColumnMapping objects
    ''' </summary>
    ''' <param name="columnMappingsXML"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ConvertXMLIntoMappings(columnMappingsXML As String) As List(Of ColumnMapping)
        Dim mappings As New List(Of ColumnMapping)

        If columnMappingsXML.Length > 0 Then

            Dim xml As New XmlDocument
            ' With no resolver, no external DTD or entity is fetched while loading.
            xml.XmlResolver = Nothing
            xml.LoadXml(columnMappingsXML)

            Dim nodes As XmlNodeList = xml.SelectNodes("//ColumnMappings/Mapping")

            If Not nodes Is Nothing Then
                For i As Integer = 0 To nodes.Count - 1
                    Dim mappingNode As XmlNode = nodes(i)
                    Dim inputColumnNode As XmlNode = mappingNode.SelectSingleNode("InputColumn")
                    Dim destinationColumnNode As XmlNode = mappingNode.SelectSingleNode("DestinationColumn")
                    Dim isKeyNode As XmlNode = mappingNode.SelectSingleNode("IsKey")
                    Dim isIdentityNode As XmlNode = mappingNode.SelectSingleNode("IsDestinationIdentity")

                    Dim mapping As New ColumnMapping

                    ' InputColumn, DestinationColumn and IsKey must be present in every
                    ' Mapping. IsDestinationIdentity may be missing, and then it is not set.
                    mapping.InputColumn = inputColumnNode.InnerText
                    mapping.DestinationColumn = destinationColumnNode.InnerText
                    mapping.IsKey = Convert.ToBoolean(isKeyNode.InnerText)

                    If isIdentityNode IsNot Nothing Then
                        mapping.IsDestinationIdentity = Convert.ToBoolean(isIdentityNode.InnerText)
                    End If

                    mappings.Add(mapping)
                Next
            End If
        End If

        Return mappings
    End Function

    ''' <summary>
    ''' Formats a table name without any brackets into a table name with square brackets and dots
    ''' </summary>
    ''' <param name="tableName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FixTableName(tableName As String) As String
        ' Each dot-separated part, or each bracketed part including any dots inside it,
        ' becomes one token. So dbo.Orders gives [dbo].[Orders] and [my.schema].t gives
        ' [my.schema].[t]. Existing brackets are stripped before re-adding, and an empty name
        ' gives an empty string.
        Dim names As List(Of String) = (From m As Match In Text.RegularExpressions.Regex.Matches(tableName, "([^\.\[]+)|\[([^\]]*)\]") Select m.Value).ToList
        Dim tmp As String = String.Empty

        For Each n As String In names
            If tmp.Length > 0 Then
                tmp += "."
            End If
            tmp += String.Format("[{0}]", n.Replace("[", "").Replace("]", ""))
        Next

        Return tmp
    End Function

    ''' <summary>
    ''' Returns just the table name token of a tablename token string. (e.g. dbo.tablename)
    ''' </summary>
    ''' <param name="tableName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetJustTableName(tableName As String) As String
        Dim names As List(Of String) = (From m As Match In Text.RegularExpressions.Regex.Matches(tableName, "[^\.\[]+|\[([^\]]*)\]") Select m.Value).ToList

        ' Returns the last of one to three parts, so db.dbo.[Order Details] gives Order
        ' Details. With four or more parts, or none, the whole input is returned with its
        ' brackets removed.
        If names.Count = 3 Then
            tableName = names(2)
        End If

        If names.Count = 2 Then
            tableName = names(1)
        End If

        If names.Count = 1 Then
            tableName = names(0)
        End If

        Return tableName.Replace("[", "").Replace("]", "")
    End Function

    ''' <summary>
    ''' Return TRUE if a property has value
    ''' </summary>
    ''' <param name="customProperty"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DoesPropertyHaveValue(ByVal customProperty As IDTSCustomProperty100) As Boolean
        ' Whitespace-only values count as no value.
        Return Not customProperty Is Nothing AndAlso Not customProperty.Value Is Nothing AndAlso customProperty.Value.ToString.Trim.Length > 0
    End Function

    ''' <summary>
    ''' Used to create a special element marked as sensitive for a custom property in SSIS 2008
    ''' </summary>
    ''' <param name="doc">The XML document on which to create the element</param>
    ''' <param name="elementName">The element name</param>
    ''' <param name="data">The data</param>
    ''' <returns>The <code>XmlElement</code> node created</returns>
    ''' <remarks>Specification for a sensitive custom property: <c>http://technet.microsoft.com/en-us/library/ms136102.aspx</c></remarks>
    Public Shared Function CreateSensitiveElement(ByVal doc As XmlDocument, ByVal elementName As String, data As String) As XmlElement
        ' CreateNode with XmlNodeType.Element returns an XmlElement, so the TryCast yields a
        ' non-null element.
        Dim ele = TryCast(doc.CreateNode(XmlNodeType.Element, elementName, "www.microsoft.com/SqlServer/Dts"), XmlElement)
        ele.InnerText = data

        Dim attr = doc.CreateAttribute("Sensitive")
        attr.Value = "1"

        ele.Attributes.Append(attr)

        Return ele
    End Function

    ''' <summary>
    ''' Reads the file in the specified location and returns its entire contents as string.
    ''' </summary>
    ''' <param name="fileName">full path to the file to read</param>
    ''' <returns>Entire file contents as string</returns>
    ''' <remarks></remarks>
    Public Shared Function GetFileContent(ByVal fileName As String) As String
        Dim reader As StreamReader = Nothing

        Try
            ' StreamReader detects a byte-order mark and otherwise reads UTF-8.
            reader = New StreamReader(fileName)

            Return reader.ReadToEnd()
        Catch ex As Exception
            Throw
        Finally
            ' The reader is closed on success and on failure.
            If Not reader Is Nothing Then
                reader.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Serializes a list object to its xml representation and returns as string
    ''' </summary>
    ''' <typeparam name="T">The datatype to infer</typeparam>
    ''' <param name="obj">The list object to serialize</param>
    ''' <returns>XML as string</returns>
    ''' <remarks></remarks>
    Public Shared Function SerializeListObject(Of T)(obj As IEnumerable(Of T)) As String
        Try
            Dim stream = New MemoryStream()
            ' The serializer is built for List(Of T), so any other sequence is copied into one.
            Dim serializer = New XmlSerializer(GetType(List(Of T)))
            Dim xmlWriter = New XmlTextWriter(stream, Encoding.UTF8)

            serializer.Serialize(xmlWriter, If(obj Is Nothing, Nothing, New List(Of T)(obj)))

            stream = CType(xmlWriter.BaseStream, MemoryStream)
            Return UTF8ByteArrayToString(stream.ToArray())
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Deserializes a string containing xml to a list object
    ''' </summary>
    ''' <typeparam name="T">The data type to infer</typeparam>
    ''' <param name="xml">The xml as string to deserialize</param>
    ''' <returns>The list object.</returns>
    ''' <remarks></remarks>
    Public Shared Function DeserializeListObject(Of T)(xml As String) As List(Of T)
        ' Must use the same List(Of T) type as SerializeListObject. Invalid XML throws
        ' InvalidOperationException.
        Dim serializer = New XmlSerializer(GetType(List(Of T)))
        Dim stream = New MemoryStream(StringToUTF8ByteArray(xml))

        Return CType(serializer.Deserialize(stream), List(Of T))
    End Function

    ''' <summary>
    '''  Helper member for serializing a list of type T ( <see cref="SharedMethods.SerializeListObject(Of T)">SharedMethods.SerializeListObject(Of T)</see> )
    ''' </summary>
    ''' <param name="characters"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function UTF8ByteArrayToString(characters As Byte()) As String
        Dim encoding = New UTF8Encoding()
        Dim constructedString = encoding.GetString(characters)

        Return constructedString
    End Function

    ''' <summary>
    ''' Helper member for deserializing a serialized list object back to its native List(Of T) representation ( <see cref="SharedMethods.DeserializeListObject(Of T)">SharedMethods.DeserializeListObject(Of T)</see> )
    ''' </summary>
    ''' <param name="pXmlString"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function StringToUTF8ByteArray(pXmlString As String) As Byte()
        Dim encoding = New UTF8Encoding()
        Dim byteArray = encoding.GetBytes(pXmlString)

        Return byteArray
    End Function

    ''' <summary>
    ''' Returns null if string is empty or null else returns original string
    ''' </summary>
    ''' <param name="str"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function EmptyToNull(ByVal str As String) As String
        Return If(String.IsNullOrEmpty(str), Nothing, str)
    End Function

    ''' <summary>
    ''' Returns empty string if string was null else returns original string
    ''' </summary>
    ''' <param name="str"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function NullToEmpty(ByVal str As String) As String
        Return If(str Is Nothing, String.Empty, str)
    End Function

    ''' <summary>
    ''' Set's the value of a custom property. Creates a custom property if it dosen't exist. Should be used only in the design time methods. Not meant for runtime.
    ''' </summary>
    ''' <param name="propName"></param>
    ''' <param name="value"></param>
    ''' <param name="props"></param>
    ''' <param name="ContainsID"></param>
    ''' <remarks></remarks>
    Public Shared Sub SetCustomPropertySafe(propName As String, value As Object, props As IDTSCustomPropertyCollection100, Optional ContainsID As Boolean = False)
        Dim prop As IDTSCustomProperty100

        For Each prop In props
            If prop.Name = propName Then
                prop.Value = value
                Return
            End If
        Next

        SetCustomPropertyNew(propName, value, props, ContainsID)
    End Sub

    Private Shared Sub SetCustomPropertyNew(propName As String, value As Object, props As IDTSCustomPropertyCollection100, Optional ContainsID As Boolean = False)
        Dim prop As IDTSCustomProperty100 = props.[New]()

        prop.Name = propName
        prop.Value = value
        prop.ContainsID = ContainsID
    End Sub

    ''' <summary>
    ''' Returns the first <see cref="IDTSVirtualInput100">IDTSVirtualInput100</see> found of the current component. This is usually the only input that exists for most components.
    ''' </summary>
    ''' <param name="mMetaData"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetVirtualInput(mMetaData As IDTSComponentMetaData100) As IDTSVirtualInput100
        If Not mMetaData Is Nothing AndAlso mMetaData.InputCollection.Count > 0 Then
            Return mMetaData.InputCollection(0).GetVirtualInput
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns the HResult error code string if metadata is available (design time) else returns the exception message.
    ''' </summary>
    ''' <param name="ex">The COMException thrown during runtime</param>
    ''' <param name="metadata">Optional IDTSComponentMetaData100 metadata object passed during design time, for more descriptive error messages. Can be passed NULL at runtime.</param>
    ''' <returns>Exception error string</returns>
    ''' <remarks></remarks>
    Public Shared Function GetDataflowException(ex As Exception, metadata As IDTSComponentMetaData100) As String
        ' The HResult lookup needs component metadata. Without it, or for non-COM exceptions,
        ' the plain message is returned.
        If TypeOf ex Is System.Runtime.InteropServices.COMException AndAlso metadata IsNot Nothing Then
            Return metadata.GetErrorDescription(CType(ex, System.Runtime.InteropServices.COMException).ErrorCode)
        Else
            Return ex.Message
        End If

    End Function

    ''' <summary>
    ''' Returns error string from an Exception object, recurses all inner exceptions
    ''' </summary>
    ''' <param name="prompt">The input object from which to return the error text.</param>
    ''' <returns>Exception message contents</returns>
    ''' <remarks></remarks>
    Public Shared Function GetException(ByVal prompt As System.Exception) As String
        Dim msg As String = String.Empty
        Dim level As Integer

        ' Nothing fails this TypeOf test and takes the Else branch, which returns an empty
        ' string.
        If TypeOf prompt Is System.Exception Then
            Dim exception As System.Exception = prompt
            msg = exception.Message

            Do While Not exception.InnerException Is Nothing
                level += 1
                exception = exception.InnerException

                If exception Is Nothing Then
                    Exit Do
                Else
                    ' Each inner level is indented three more spaces. Outer A, inner B and
                    ' innermost C give A, then B after three spaces, then C after six, each on
                    ' its own line.
                    msg &= Environment.NewLine & Space(level * 3) & exception.Message
                End If
            Loop

            Return msg
        Else
            If prompt Is Nothing Then
                Return String.Empty
            Else
                msg = prompt.ToString()
                Return msg
            End If
        End If
    End Function

    ''' <summary>
    ''' Gets the (corresponding) DbType of the Type
    ''' </summary>
    ''' <param name="type"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetDbType(ByVal type As Type) As DbType
        Dim name As String = type.Name
        Dim result As DbType = DbType.[String]

        Try
            ' Matches on the short type name, ignoring case, so Int32 gives DbType.Int32 and
            ' Guid gives DbType.Guid. Byte[] and TimeSpan fail to parse and are mapped below.
            ' Any other parse failure returns String.
            result = CType([Enum].Parse(GetType(DbType), name, True), DbType)
        Catch e As Exception
            If type.FullName = "System.Byte[]" Then
                Return DbType.Binary
            ElseIf type.FullName = "System.TimeSpan" Then
                Return DbType.Time
            End If
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Safely gets the type of row
    ''' </summary>
    ''' <param name="rowCurr"></param>
    ''' <returns>System.Type</returns>
    ''' <remarks></remarks>
    Public Shared Function GetRowType(rowCurr As DataRow) As Type
        Dim result As Type = GetType(DBNull)

        Try
            ' A schema row whose DataType is missing or not a Type leaves the DBNull type,
            ' which the buffer-type lookup later rejects.
            result = DirectCast(rowCurr("DataType"), Type)
        Catch ex As Exception
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Safely sets the type of row
    ''' </summary>
    ''' <param name="rowCurr">The current row</param>
    ''' <param name="isSqlClient">Is the connection manager a SQL Server .NET provider</param>
    ''' <param name="DtsType">(OUTPUT) The SSIS data type</param>
    ''' <param name="Length">(OUTPUT) The length</param>
    ''' <param name="Precision">(OUTPUT) The precision</param>
    ''' <param name="Scale">(OUTPUT) The scale</param>
    ''' <param name="CodePage">(OUTPUT) The code page</param>
    ''' <remarks></remarks>
    Public Shared Sub GetDtsTypeFromDataRecord(rowCurr As DataRow, isSqlClient As Boolean, ByRef DtsType As DataType, ByRef Length As Integer, ByRef Precision As Integer, ByRef Scale As Integer, ByRef CodePage As Integer)
        Dim recordType As Type = GetType(DBNull)
        ' The ByRef outputs are reset first. If an exception escapes, the caller's variables
        ' hold DT_EMPTY and zeros.
        DtsType = DataType.DT_EMPTY
        Length = 0
        Precision = 0
        Scale = 0
        CodePage = 0

        ' NOTE:  GetOleDbSchemaTable doesn't support/work for our target OleDb & ODBC providers, 
        ' and the table auto generator doesn't support creating SQL Ce 3.5 tables, so the schema
        ' table dosen't provide enough information for our Dts tables.  Instead, we lookup the ssis
        ' type perform schema discovery by querying the resultset property on the 
        ' OleDbCommand/OdbcCommand/SqlCeCommand.
        Try
            ' SqlClient UDT columns become DT_BYTES before the DataType column is examined.
            If isSqlClient AndAlso CInt(rowCurr("ProviderType")) = SqlDbType.Udt Then
                DtsType = DataType.DT_BYTES
            Else
                recordType = GetRowType(rowCurr)

                ' For TimeSpan and DateTime the SqlClient provider type chooses between the
                ' plain and the 2-suffixed SSIS types. Without SqlClient the plain types are
                ' used.
                If recordType.Equals(GetType(TimeSpan)) Then
                    If isSqlClient AndAlso CInt(rowCurr("ProviderType")) = SqlDbType.Time Then
                        DtsType = DataType.DT_DBTIME2
                    Else
                        DtsType = DataType.DT_DBTIME
                    End If
                ElseIf recordType.Equals(GetType(DateTime)) Then
                    If isSqlClient AndAlso CInt(rowCurr("ProviderType")) = SqlDbType.DateTime2 Then
                        DtsType = DataType.DT_DBTIMESTAMP2
                    ElseIf isSqlClient AndAlso CInt(rowCurr("ProviderType")) = SqlDbType.Date Then
                        DtsType = DataType.DT_DBDATE
                    Else
                        DtsType = DataType.DT_DBTIMESTAMP
                    End If
                Else
                    DtsType = DataRecordTypeToBufferType(recordType)
                End If
            End If
        Catch ex As UnsupportedDataRecordTypeException
            ' Only UnsupportedDataRecordTypeException is mapped to DT_NTEXT. The plain
            ' Exception thrown by idxOfDataRecordType for an unknown type propagates to the
            ' caller.
            DtsType = DataType.DT_NTEXT
        End Try


        ' IsLong is applied before the length checks, so a long string column becomes DT_NTEXT
        ' whatever its ColumnSize. It is read outside the Try, so a failure here reaches the
        ' caller.
        If CBool(rowCurr("IsLong")) Then
            If DtsType = DataType.DT_WSTR Then
                DtsType = DataType.DT_NTEXT
            ElseIf DtsType = DataType.DT_BYTES Then
                DtsType = DataType.DT_IMAGE
            End If
        End If

        If DtsType = DataType.DT_WSTR Then
            Length = CInt(rowCurr("ColumnSize"))

            ' DT_WSTR is kept only for lengths 1 to 4000. A size of 0, a negative size or
            ' anything larger becomes DT_NTEXT with length 0, so ColumnSize 4001 gives
            ' DT_NTEXT.
            If Length <= 0 OrElse Length > 4000 Then
                Length = 0
                DtsType = DataType.DT_NTEXT
            End If

        ElseIf DtsType = DataType.DT_BYTES Then
            Length = CInt(rowCurr("ColumnSize"))

            ' The same rule applies to bytes with a limit of 8000. ColumnSize 8001 or 0 gives
            ' DT_IMAGE with length 0.
            If Length <= 0 OrElse Length > 8000 Then
                Length = 0
                DtsType = DataType.DT_IMAGE
            End If

        ElseIf DtsType = DataType.DT_NUMERIC Then

            ' SQL 9 SMO base scripter seems to consider all decimal columns
            ' to be Non NSQL (DTM) decimals and limits their scale to 4
            If rowCurr("DataTypeName").ToString.Contains("money") Then
                ' Only the exact name money gets precision 19 and scale 4. Any other name
                ' containing money gets 10 and 4. Either way the type becomes DT_CY.
                If rowCurr("DataTypeName").ToString = "money" Then
                    Precision = 19
                    Scale = 4
                Else
                    Precision = 10
                    Scale = 4
                End If

                DtsType = DataType.DT_CY
            Else
                ' Workaround the access oddity
                Try
                    Precision = Convert.ToInt16(rowCurr("NumericPrecision"), CultureInfo.InvariantCulture)
                Catch ex As SystemException
                    ' An unreadable precision falls back to the maximum of 38.
                    Precision = 38
                End Try

                ' Try to workaround numeric issue in ODBC (and possibly OleDb)
                Try
                    Scale = Convert.ToInt16(rowCurr("NumericScale"), CultureInfo.InvariantCulture)
                Catch ex As SystemException
                    ' 255 is outside 0..37, so the fix-up below always rewrites it.
                    Scale = 255
                End Try

                ' The range of a numeric is 1 to 38
                If Precision <> 0 OrElse Scale <> 0 Then
                    ' Precision and scale both 0 are left as they are. Any other precision
                    ' outside 1..38 is forced to 38, so precision 0 with scale 2 becomes
                    ' precision 38.
                    If Precision < 1 OrElse Precision > 38 Then
                        Precision = 38
                    End If
                End If

                ' Scale does not contribute to the overflow. SSIS limits the SCALE to something less
                ' than the PRECISION
                If Scale < 0 OrElse Scale > 37 Then
                    ' Worked cases: precision 10 with an unreadable scale (255) becomes scale
                    ' 10, precision 20. Precision 30 becomes scale 8, precision 38. Precision
                    ' 38 gives scale 0, which is then raised to 4.
                    If Precision <= 19 Then
                        Scale = Precision
                        Precision += Scale
                    Else
                        Scale = 38 - Precision
                        Precision = 38

                        If Scale < 4 Then
                            Scale = 4
                        End If
                    End If

                End If
            End If
        ElseIf DtsType = DataType.DT_DBTIME2 OrElse DtsType = DataType.DT_DBTIMESTAMP2 OrElse DtsType = DataType.DT_DBTIMESTAMPOFFSET Then
            Try
                Scale = Convert.ToInt16(rowCurr("NumericScale"), CultureInfo.InvariantCulture)

                ' Fractional-second scale is kept within 0..7. A missing or out-of-range value
                ' becomes 7.
                If Scale < 0 OrElse Scale > 7 Then
                    Scale = 7
                End If
            Catch ex As SystemException
                Scale = 7
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Converts a data record type to a buffer type
    ''' </summary>
    ''' <param name="type">The type to convert</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DataRecordTypeToBufferType(type As Type) As DataType
        ' Index-aligned with the types array in idxOfDataRecordType. For example, Int32 is at
        ' index 9 there and DT_I4 is at index 9 here.
        Dim bufferTypes As DataType() = {DataType.DT_WSTR, DataType.DT_BYTES, DataType.DT_DBTIMESTAMP, DataType.DT_DBTIMESTAMPOFFSET, _
                DataType.DT_DBTIME2, DataType.DT_NUMERIC, DataType.DT_GUID, DataType.DT_I1, DataType.DT_I2, DataType.DT_I4, _
                DataType.DT_I8, DataType.DT_BOOL, DataType.DT_R4, DataType.DT_R8, DataType.DT_UI1, DataType.DT_UI2, _
                DataType.DT_UI4, DataType.DT_UI8, DataType.DT_CY}

        Return bufferTypes(idxOfDataRecordType(type))
    End Function

    ''' <summary>
    ''' Gets the index of a specified data record type. Throws ex if not found.
    ''' </summary>
    ''' <param name="type">The type to find the corresponding index for</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function idxOfDataRecordType(type As Type) As Integer
        ' Any type whose full name contains Microsoft.SqlServer.Types gets index 1, which maps
        ' to DT_BYTES.
        If type.FullName.Contains("Microsoft.SqlServer.Types") Then
            Return 1
        End If

        ' Each entry's index must match the entry at the same index in the bufferTypes array
        ' of DataRecordTypeToBufferType, so adding or moving a type means changing both arrays
        ' together. Decimal also sits at the last index. The loop returns at the first match,
        ' so Decimal always yields 5 (DT_NUMERIC).
        Dim types As Type() = {GetType(String), GetType(Byte()), GetType(DateTime), GetType(DateTimeOffset), GetType(TimeSpan), _
                GetType(Decimal), GetType(Guid), GetType(SByte), GetType(Int16), GetType(Int32), GetType(Int64), GetType(Boolean), _
                GetType(Single), GetType(Double), GetType(Byte), GetType(UInt16), GetType(UInt32), GetType(UInt64), GetType(Decimal)}

        For i As Integer = 0 To types.Length - 1
            If type.Equals(types(i)) Then
                Return i
            End If
        Next

        ' Any type not listed ends here, including the DBNull type that GetRowType returns
        ' when DataType cannot be read.
        Throw New Exception("Unexpected column type: " + type.ToString())
    End Function

    ''' <summary>
    ''' Returns the (corresponding) DataRecord type of a Buffer type
    ''' </summary>
    ''' <param name="type">The buffer type</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function BufferTypeToDataRecordType(type As DataType) As Type
        ' Entry i is the managed type for the i-th buffer type in idxOfBufferType. For
        ' example, DT_CY is at index 19 there and maps to Decimal here.
        Dim recordTypes As Type() = {GetType(String), GetType(String), GetType(Byte()), GetType(DateTime), _
                GetType(DateTimeOffset), GetType(TimeSpan), GetType(Decimal), GetType(Guid), GetType(SByte), _
                GetType(Int16), GetType(Int32), GetType(Int64), GetType(Boolean), GetType(Single), GetType(Double), _
                GetType(Byte), GetType(UInt16), GetType(UInt32), GetType(UInt64), GetType(Decimal)}

        Return recordTypes(idxOfBufferType(type))
    End Function

    ''' <summary>
    ''' Returns the index of a specified buffer type. Throws ex if not found.
    ''' </summary>
    ''' <param name="type">The type</param>
    ''' <returns>Integer - the index of the type in the list of buffer types</returns>
    ''' <remarks></remarks>
    Public Shared Function idxOfBufferType(type As DataType) As Integer
        ' Index-aligned with recordTypes in BufferTypeToDataRecordType. Both DT_WSTR and
        ' DT_STR map to String, so this list has one more entry than the data-record lists.
        ' DT_NTEXT, DT_TEXT and DT_IMAGE are not listed and throw below.
        Dim types As DataType() = {DataType.DT_WSTR, DataType.DT_STR, DataType.DT_BYTES, DataType.DT_DBTIMESTAMP, _
                DataType.DT_DBTIMESTAMPOFFSET, DataType.DT_DBTIME2, DataType.DT_NUMERIC, DataType.DT_GUID, _
                DataType.DT_I1, DataType.DT_I2, DataType.DT_I4, DataType.DT_I8, DataType.DT_BOOL, DataType.DT_R4, _
                DataType.DT_R8, DataType.DT_UI1, DataType.DT_UI2, DataType.DT_UI4, DataType.DT_UI8, DataType.DT_CY}

        For i As Integer = 0 To types.Length - 1
            If types(i) = type Then
                Return i
            End If
        Next

        Throw New Exception("Unexpected column type")
    End Function

    ''' <summary>
    ''' Attempt to read the datatype from the variable
    ''' </summary>
    ''' <param name="dt">The source datatype</param>
    ''' <param name="IsLong">Determine if the pipeline datatype is a long datatype</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <CLSCompliant(False)>
    Public Shared Function ConvertBufferDataTypeToFitManaged(dt As DataType, ByRef IsLong As Boolean) As DataType
        ' Reset first so an earlier value in the caller's variable never leaks through.
        IsLong = False

        Select Case dt
            Case DataType.DT_I1, DataType.DT_I2, DataType.DT_I4, DataType.DT_I8, _
                 DataType.DT_UI1, DataType.DT_UI2, DataType.DT_UI4, DataType.DT_UI8, _
                 DataType.DT_R4, DataType.DT_R8
                Return dt
            Case DataType.DT_CY, DataType.DT_DECIMAL
                Return DataType.DT_NUMERIC
            Case DataType.DT_DATE, DataType.DT_FILETIME, DataType.DT_DBDATE, DataType.DT_DBTIMESTAMP2
                Return DataType.DT_DBTIMESTAMP
            Case DataType.DT_BOOL
                ' Booleans are widened to DT_I4.
                Return DataType.DT_I4
            Case DataType.DT_GUID
                Return dt
            Case DataType.DT_BYTES, DataType.DT_WSTR, DataType.DT_NUMERIC, DataType.DT_DBTIMESTAMP
                Return dt
            Case DataType.DT_STR
                Return DataType.DT_WSTR
            Case DataType.DT_DBTIME
                Return DataType.DT_DBTIME2
            Case DataType.DT_DBTIME2, DataType.DT_DBTIMESTAMPOFFSET
                Return dt

            Case DataType.DT_IMAGE
                IsLong = True
                Return DataType.DT_BYTES

            ' Long types come back as their short counterpart with IsLong set. Types not
            ' listed are returned unchanged with IsLong False.
            Case DataType.DT_TEXT, DataType.DT_NTEXT
                IsLong = True
                Return DataType.DT_WSTR
        End Select

        Return dt
    End Function

    ''' <summary>
    ''' Loads a key value from the repository table
    ''' </summary>
    ''' <param name="conn">The connection manager name for the repository database connection</param>
    ''' <param name="key">The key to load</param>
    ''' <param name="defaultValue">The default value to load in case key does not exists in the repository</param>
    ''' <returns>Value from repository if exists else the default value</returns>
    ''' <remarks>Overload 1 of 2</remarks>
    Public Shared Function LoadRepoValue(ByVal conn As ConnectionManager, key As Object, defaultValue As Object) As Object
        ' The key and default travel as a two-item ParamArray, which selects load mode with a
        ' default.
        Return SharedMethods.SaveOrLoadTableValue(conn, True, REPO_TABLE_NAME, REPO_COLNAME_KEY, REPO_COLNAME_VALUE, REPO_COLNAME_LASTSAVEDON, key, defaultValue)
    End Function

    ''' <summary>
    ''' Given one or more pairs of [key],[value] string objects, inserts/updates them into the repository table in generic format
    ''' </summary>
    ''' <param name="conn">The connection manager name for the repository database connection</param>
    ''' <param name="keyvalPair">List of key value pairs</param>
    ''' <returns> The original value of the first key value pair specified</returns>
    ''' <remarks>Overload 1 of 2</remarks>
    Public Shared Function SaveRepoValue(ByVal conn As ConnectionManager, ParamArray keyvalPair As Object()) As Object
        SharedMethods.SaveOrLoadTableValue(conn, False, REPO_TABLE_NAME, REPO_COLNAME_KEY, REPO_COLNAME_VALUE, REPO_COLNAME_LASTSAVEDON, keyvalPair)
        ' Returns the first value as passed in, not anything read back from the table.
        Return keyvalPair(1)
    End Function

    ''' <summary>
    ''' Execute a database query on specified connection manager for storing a value in any generic value table in the repository of the form [tablename] ([key] [column]).
    ''' </summary>
    ''' <param name="conn">The repository database connection manager</param>
    ''' <param name="returnValue"><para>If true then the method click will find and return the value that matches the key specified/</para></param>
    ''' <param name="tableName">Name of the table with the key and value column</param>
    ''' <param name="keyColName">Name of the primary key column of the value table</param>
    ''' <param name="valColName">Name of the value column</param>
    ''' <param name="lastSavedTimeStampColName">Specify this to update this column with the current time automatically with every row update</param>
    ''' <param name="keyvalPair">Take input in the form of one or more pairs of [key],[value].(NOTE: KEY MUST BE A STRING VALUE, IT IS CONVERTED TO STRING IF PASSED AS OTHER DATA TYPE. VALUE CAN BE ANY PRIMITIVE DATA TYPE).<br></br><br>So we can pass ["col1"],[DateTime.Now],["col2"],["Hello World"] as a sample to insert/update 2 values in Key1 and Key2 in a single execution.</br></param>
    ''' <returns>If returnValue is TRUE then it returns the value that was found for key = the first keyvalPair[0]. If returnValue is FALSE then returns the original keyvalPair[1]</returns>
    ''' <remarks></remarks>
    Public Shared Function SaveOrLoadTableValue(ByVal conn As ConnectionManager, ByVal returnValue As Boolean, _
                                             ByVal tableName As String, ByVal keyColName As String, _
                                             ByVal valColName As String, ByVal lastSavedTimeStampColName As String, _
                                             ByVal ParamArray keyvalPair() As Object) As Object


        Dim argNum As Integer = 0
        Dim sb As New StringBuilder
        Dim val As Object = Nothing

        'Check parameter format
        If returnValue AndAlso keyvalPair.Length > 2 Then
            Throw New Exception("Invalid number of arguments supplied. Refer documentation for correct syntax.")
        ElseIf Not returnValue AndAlso keyvalPair.Length Mod 2 <> 0 Then
            Throw New Exception("Invalid number of arguments supplied. Make sure key and value both are passed (e.g. key1, val1, key2, val2...keyN, valN)")
        End If

        If returnValue Then

            ' The default is used only when the query yields no row. A row whose value is NULL
            ' comes back as DBNull.
            If keyvalPair.Length = 2 Then
                'If default value specified then assign
                val = keyvalPair(1)
            End If

            sb.Append(String.Format("SELECT {0} AS VAL_COL FROM [{1}] WHERE [{2}]={3}", _
                                valColName, tableName, keyColName, SharedMethods.SqlQuote(keyvalPair(0))))

        Else

            ' argNum is 1-based. At each even argNum the value is v and its key is
            ' keyvalPair(argNum - 2). For ("a", 1, "b", 2) this pairs a with 1 at argNum 2 and
            ' b with 2 at argNum 4.
            For Each v As Object In keyvalPair

                argNum += 1

                If argNum Mod 2 = 0 Then

                    Dim valu As Object = v
                    Dim kkey As String = SharedMethods.SqlQuote(keyvalPair(argNum - 2))
                    Dim vvalue As String = SharedMethods.SqlQuote(valu)

                    ' Each pair adds an IF NOT EXISTS / INSERT / ELSE / UPDATE block, and all
                    ' blocks run as one batch. A key therefore gets a row on its first save
                    ' and is updated afterwards.
                    sb.AppendLine(String.Format("IF NOT EXISTS(SELECT * FROM [{1}] WHERE [{2}]={3})", valColName, tableName, keyColName, kkey))

                    If String.IsNullOrEmpty(lastSavedTimeStampColName) Then
                        sb.AppendLine(String.Format("INSERT INTO [{0}] ([{1}] , [{2}] ) VALUES ({3} , {4} )", _
                                                     tableName, keyColName, valColName, kkey, vvalue))
                    Else
                        ' When a timestamp column name is given, GETDATE() stamps it on insert
                        ' and on update alike.
                        sb.AppendLine(String.Format("INSERT INTO [{0}] ([{1}] , [{2}] , [{3}]) VALUES ({4} , {5} , GETDATE())", _
                                                     tableName, keyColName, valColName, lastSavedTimeStampColName, kkey, vvalue))
                    End If

                    sb.AppendLine("ELSE")

                    If String.IsNullOrEmpty(lastSavedTimeStampColName) Then
                        sb.AppendLine(String.Format("UPDATE [{0}] SET [{1}] = {2} WHERE [{3}] = {4}", _
                                            tableName, valColName, vvalue, keyColName, kkey))
                    Else
                        sb.AppendLine(String.Format("UPDATE [{0}] SET [{1}] = {2}, [{5}]=GETDATE() WHERE [{3}] = {4}", _
                                                    tableName, valColName, vvalue, keyColName, kkey, lastSavedTimeStampColName))
                    End If

                Else

                    Dim k As String = CStr(v)

                End If
            Next
        End If

        ' In save mode val is Nothing and this returns the affected-row count from
        ' ExecuteNonQuery.
        Return SharedMethods.ExecuteQuery(conn, returnValue, sb.ToString, val)

    End Function


    ''' <summary>
    ''' Returns an SQL quoted version of a variable
    ''' </summary>
    ''' <param name="v"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SqlQuote(ByVal v As Object) As String
        ' Nothing becomes the unquoted literal NULL. Everything else becomes quoted text with
        ' single quotes doubled, so it's becomes 'it''s'. Numbers and dates are sent as their
        ' ToString text under the current culture, and DBNull.Value becomes ''.
        If v Is Nothing Then Return "NULL"
        Return "'" + v.ToString().Replace("'", "''") + "'"
    End Function

    ''' <summary>
    ''' Executes a query against the specified outside connection with input and output parameters
    ''' </summary>
    ''' <param name="dbconn">The output database connection to execute against</param>
    ''' <param name="isStoredProc">Is the query a stored proc</param>
    ''' <param name="sql">The sql to execute</param>
    ''' <param name="timeout">The timeout in seconds for the command</param>
    ''' <param name="colIdx">No value or 0 = ExecuteScalar, -1 = first resultset as table, otherwise named or indexed column of the first row</param>
    ''' <param name="vars">The variables instance</param>
    ''' <param name="paramsUser">The input/output parameters</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ExecuteQueryWithParamsDB(ByVal dbconn As DbConnection, isStoredProc As Boolean, ByVal sql As String, ByVal timeout As Integer, ByVal colIdx As Object, ByVal vars As Object, ByVal ParamArray paramsUser As System.Data.IDbDataParameter()) As Object
        Dim val As Object
        Dim inputOuputRetvals As Boolean

        Dim retVal As Object = Nothing
        Dim readerHasRow As Boolean = False
        Dim returnParam As System.Data.IDbDataParameter = Nothing
        Dim returnCode As System.Data.IDbDataParameter = Nothing

        ' The connection is opened only when closed and is never closed here. The caller owns
        ' the connection's lifetime.
        If dbconn.State = ConnectionState.Closed Then dbconn.Open()

        Dim icmd As DbCommand = dbconn.CreateCommand()

        ' A timeout of 0 means the command waits without limit.
        icmd.CommandTimeout = timeout

        If isStoredProc Then
            icmd.CommandType = CommandType.StoredProcedure
        End If

        icmd.CommandText = sql

        inputOuputRetvals = False

        Dim outputParams As Dictionary(Of Global.System.Data.IDbDataParameter, Global.System.Data.IDbDataParameter) = Nothing

        If Not paramsUser Is Nothing Then
            For Each param As Global.System.Data.IDbDataParameter In paramsUser
                ' A fresh parameter is created on this command and the caller's settings are
                ' copied onto it, so the caller's parameter objects are never attached to the
                ' command. The map below links each original to its copy.
                Dim parameter = icmd.CreateParameter

                parameter.ParameterName = param.ParameterName
                parameter.Direction = param.Direction
                parameter.DbType = param.DbType
                parameter.Precision = param.Precision
                parameter.Scale = param.Scale
                parameter.Size = param.Size

                If parameter.Direction = ParameterDirection.ReturnValue Then
                    returnCode = parameter
                End If

                ' A parameter whose Value is itself a data parameter marks the slot whose
                ' result is returned. It is sent with no value and takes priority over the
                ' return code and the scalar result at the end.
                If (TypeOf param.Value Is System.Data.IDataParameter) Then
                    returnParam = parameter
                    parameter.Value = Nothing
                Else
                    ' For output directions the caller's Value is not data but the target. It
                    ' is either a variable name or a DictionaryEntry naming an object and a
                    ' field.
                    If parameter.Direction = ParameterDirection.InputOutput OrElse parameter.Direction = ParameterDirection.Output OrElse parameter.Direction = ParameterDirection.ReturnValue Then
                        inputOuputRetvals = True

                        If outputParams Is Nothing Then
                            outputParams = New Dictionary(Of Global.System.Data.IDbDataParameter, Global.System.Data.IDbDataParameter)
                        End If

                        outputParams.Add(param, parameter)


                        If parameter.Direction = ParameterDirection.Output OrElse parameter.Direction = ParameterDirection.ReturnValue Then

                            parameter.Value = Nothing

                        Else
                            ' InputOutput parameters are seeded from the variable named in
                            ' Value. vars must then be a VariableDispenser or the cast fails.
                            parameter.Value = SharedMethods.GetVariable(DirectCast(vars, VariableDispenser), param.Value.ToString)
                        End If
                    Else
                        ' Plain input parameters pass their Value through unchanged.
                        parameter.Value = param.Value
                    End If
                End If

                icmd.Parameters.Add(parameter)
            Next
        End If

        ' Convert.ToString(Nothing) is empty, so a missing colIdx also selects ExecuteScalar.
        If String.IsNullOrEmpty(Convert.ToString(colIdx)) OrElse colIdx.ToString() = "0" Then
            retVal = icmd.ExecuteScalar
        Else
            ' The first result table is returned straight away, so in this mode output
            ' parameters are not copied back.
            If colIdx.ToString = "-1" Then
                Dim idbAdapter As IDbDataAdapter

                ' Any command that is not an OleDbCommand is cast to SqlCommand, and commands
                ' from other providers fail that cast.
                If TypeOf icmd Is OleDbCommand Then
                    idbAdapter = New Global.System.Data.OleDb.OleDbDataAdapter(DirectCast(icmd, OleDbCommand))
                Else
                    idbAdapter = New Global.System.Data.SqlClient.SqlDataAdapter(DirectCast(icmd, SqlCommand))
                End If

                Dim oDS As DataSet = New System.Data.DataSet
                'Return entire dataset with default values if any
                idbAdapter.Fill(oDS)

                Return oDS.Tables(0)

            Else
                'Return perhaps first row first column scalar value if default values provided
                'If Using of Reader then reads values and return if colIdx is specified
                ' it's no matter if there was an io parameter or not, if it has hard coded value read it in using a reader
                Using dr As IDataReader = icmd.ExecuteReader()

                Do While dr.Read()
                    ' A String colIdx is always treated as a column name, even "2". Pass an
                    ' Integer to read by ordinal. The value from the first row is returned after
                    ' the reader is closed and the output copy-back below has run.
                    readerHasRow = True
                    If TypeOf colIdx Is String Then
                        retVal = dr(colIdx.ToString)
                    Else
                        retVal = dr(CInt(colIdx))
                    End If
                    Exit Do
                Loop
                End Using
            End If
        End If

        ' read in any io params
        If inputOuputRetvals Then
            ' Don't look for or try to set the output from the return value of a stored procedure
            For Each kvp As KeyValuePair(Of Global.System.Data.IDbDataParameter, Global.System.Data.IDbDataParameter) In outputParams
                Dim ioParam As Global.System.Data.IDbDataParameter = kvp.Key

                ' Return-value parameters whose original Value is Nothing have no target and
                ' are skipped.
                If Not (ioParam.Direction = ParameterDirection.ReturnValue AndAlso ioParam.Value Is Nothing) Then
                    Dim oParam As Global.System.Data.IDbDataParameter = kvp.Value

                    ' if there is a dictionary entry we need to set a private member explicitly as follows
                    If TypeOf ioParam.Value Is DictionaryEntry Then
                        Dim entry As DictionaryEntry = CType(ioParam.Value, DictionaryEntry)

                        ' Key is the target object and Value is the name of a non-public
                        ' instance field on it. Reflection sets that field to the output
                        ' value.
                        entry.Key.[GetType]().GetField(Convert.ToString(entry.Value), System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic).SetValue(entry.Key, oParam.Value)

                    Else
                        ' Value is the name of the SSIS variable that receives the output.
                        Dim varName As String = ioParam.Value.ToString
                        ' dont bother with manage prefix
                        SharedMethods.SetVariable(DirectCast(vars, VariableDispenser), varName, oParam.Value)
                    End If
                End If
            Next
        End If

        If readerHasRow Then
            Return retVal
        End If

        ' Priority: the marked data parameter first, then a ReturnValue parameter, then the
        ' scalar result.
        If Not returnParam Is Nothing Then
            val = returnParam.Value
        ElseIf Not returnCode Is Nothing Then
            val = returnCode.Value
        Else
            val = retVal
        End If

        Return val
    End Function

    ''' <summary>
    ''' Gets a variables value from a variable dispenser
    ''' </summary>
    ''' <param name="vars">The variable dispenser</param>
    ''' <param name="varName">The variable name to fetch</param>
    ''' <returns>The variable value</returns>
    ''' <remarks></remarks>
    Public Shared Function GetVariable(ByVal vars As Microsoft.SqlServer.Dts.Runtime.Wrapper.IDTSVariableDispenser100, ByVal varName As String) As Object
        Dim locked As Microsoft.SqlServer.Dts.Runtime.Wrapper.IDTSVariables100 = Nothing

        Try
            vars.LockOneForRead(varName, locked)

            ' Only one variable is locked, so it is always at index 0.
            Return locked(0).Value
        Finally
            locked.Unlock()
        End Try
    End Function

    ''' <summary>
    ''' Sets a value to a variable in a variable dispenser
    ''' </summary>
    ''' <param name="vars">The variable dispenser</param>
    ''' <param name="varName">The variable name to set</param>
    ''' <param name="value">The value to set</param>
    ''' <remarks></remarks>
    Public Shared Function SetVariable(ByVal vars As Microsoft.SqlServer.Dts.Runtime.Wrapper.IDTSVariableDispenser100, ByVal varName As String, ByVal value As Object) As Object
        Dim locked As Microsoft.SqlServer.Dts.Runtime.Wrapper.IDTSVariables100 = Nothing

        Try
            vars.LockOneForWrite(varName, locked)

            Dim val As Object

            Try
                ' Converts to the runtime type of the current value, so "42" written to an
                ' Int32 variable stores 42. A failed conversion, or a current value of
                ' Nothing, stores the value unconverted.
                val = Convert.ChangeType(value, locked(0).Value.[GetType]())
            Catch e As Exception
                val = value
            End Try

            locked(0).Value = val
        Finally
            locked.Unlock()
        End Try

        ' Returns the argument as passed, not the converted value.
        Return value
    End Function

    ''' <summary>
    ''' Gets the response xml for a given url and given soap message
    ''' </summary>
    ''' <param name="url">The URL to get the response from</param>
    ''' <param name="headers">Custom headers to include in the request</param>
    ''' <param name="soapMessage">The SOAP message to submit to the web service</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSoapResponseXml(ByVal url As String, ByVal headers As WebHeaderCollection, ByVal soapMessage As String) As XmlDocument
        Dim responseDoc = New XmlDocument()
        responseDoc.XmlResolver = Nothing
        Dim req = WebRequest.Create(url)

        ' GET is used when there is no SOAP message. A message switches the request to POST
        ' with the SOAP 1.2 content type.
        req.Method = "GET"
        ' The timeout is in milliseconds: 180000 is three minutes.
        req.Timeout = 180000

        If headers IsNot Nothing Then
            req.Headers.Add(headers)
        End If

        If Not String.IsNullOrEmpty(soapMessage) Then
            req.Method = "POST"
            req.ContentType = "application/soap+xml; charset=UTF-8"

            Using requestStream = req.GetRequestStream()
                Dim buffer As Byte() = Text.Encoding.UTF8.GetBytes(soapMessage)

                requestStream.Write(buffer, 0, buffer.Length)
            End Using
        End If

        ' GetResponse throws a WebException for error status codes, so a fault response is
        ' never loaded into the document.
        Using response = req.GetResponse()
            responseDoc.Load(response.GetResponseStream())
        End Using

        Return responseDoc
    End Function

    ''' <summary>
    ''' Formats XML contents by adding line breaks and indentation for easier reading
    ''' </summary>
    ''' <param name="doc">The Xml document to format</param>
    ''' <returns>Formatted XML string</returns>
    ''' <remarks></remarks>
    Public Shared Function AddFormattingToXml(doc As XmlDocument) As String
        Using sw As New StringWriter(CultureInfo.InvariantCulture)

            Using writer As XmlWriter = XmlWriter.Create(sw, GetDefaultXmlSettings())
                doc.Save(writer)
            End Using

            Return sw.ToString()
        End Using
    End Function

    Public Shared Function GetDefaultXmlSettings() As XmlWriterSettings
        ' Omitting the declaration avoids an encoding="utf-16" header, which a StringWriter
        ' would otherwise report.
        Return New XmlWriterSettings() With {.OmitXmlDeclaration = True, .Indent = True}
    End Function

    ''' <summary>
    ''' Executes a database query in a connection manager (NOTE: Should be used only at design time area. At runtime, use the ExecuteQueryWithParams methods)
    ''' </summary>
    ''' <param name="conn">The connection manager to execute against</param>
    ''' <param name="sql">The query to execute</param>
    ''' <param name="returnValue">Is return result needed</param>
    ''' <param name="defaultValue">The default value if key not found or returns null</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ExecuteQuery(ByVal conn As ConnectionManager, ByVal returnValue As Boolean, ByVal sql As String, Optional ByVal defaultValue As Object = Nothing) As Object

        Dim cmd As DbCommand
        Dim dbconn = GetConnectionFromConnectionManager(conn)

        ' The connection is opened only when closed and is not closed afterwards.
        If dbconn.State = ConnectionState.Closed Then dbconn.Open()

        cmd = dbconn.CreateCommand()
        cmd.CommandText = sql

        If returnValue Then
            ' With no default, ExecuteScalar's result is passed through: Nothing for no rows,
            ' DBNull for a NULL value.
            If defaultValue Is Nothing Then
                'Return SCALAR Value
                Return cmd.ExecuteScalar()
            Else
                'Return SCALAR Value
                Dim result = cmd.ExecuteScalar()

                ' Only a missing row triggers the default. DBNull is returned as is.
                If result Is Nothing Then
                    Return defaultValue
                Else
                    Return result
                End If
            End If
        Else
            ' Without a return value, the affected-row count is returned.
            Return cmd.ExecuteNonQuery()
        End If
    End Function

End Class
