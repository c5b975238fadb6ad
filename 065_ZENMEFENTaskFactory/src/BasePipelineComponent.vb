' Gives derived SSIS data flow components shared helpers for column metadata, database
' connections, package variables and event reporting. Column mappings are written as XML into a
' custom property, spread onto input columns and external metadata columns by
' UpdateColumnMappingsToColumnProperties, and read back by CreateColumnMappingsFromMetadata.
' GetCurrentColumnMappings takes a snapshot of the links between external and input columns, and
' RemapColumnMappings restores them by name after the external columns are rebuilt. GetConnection
' finds the manager through GetConnectionManager, then GetConnectionFromConnectionManager acquires
' the connection and may check the server version. Most column helpers use InputCollection(0), so
' the component needs at least one input before calling them.
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Runtime
Imports System.Runtime.InteropServices
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports System.Text.RegularExpressions

Public Class BasePipelineComponent
    Inherits PipelineComponent

    ''' <summary>
    ''' Holds the buffer index and the type details of one column together, so code can carry them
    ''' as one value.
    ''' </summary>
    Structure ColumnInfo
        Dim BufferIndex As Integer
        Dim Name As String
        Dim DataType As Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType
        Dim Length As Integer
        Dim Precision As Integer
        Dim Scale As Integer
        Dim CodePage As Integer
        Dim SortKeyPosition As Integer
    End Structure

    ''' <summary>
    ''' Compared with the number before the first dot of the server's product version in
    ''' GetConnectionFromConnectionManager.
    ''' </summary>
    Private Const MinimumSqlVersion As Byte = 9

    ''' <summary>
    ''' When True, ReinitializeMetaData selects every upstream column that is not yet an input
    ''' column.
    ''' </summary>
    Public Overridable Property AlwaysUseAllVirtualInputColumns As Boolean = True
    Public Overridable Property SupportErrorOut As Boolean = True
    Public Overridable Property IsAsynchronousTransform As Boolean

    ''' <summary>
    ''' Gates FireDebugInformation; while False, the debug messages in this class are dropped.
    ''' </summary>
    Protected Property DebugMode As Boolean

    ''' <summary>
    ''' Walks the components of the container that hosts the manager and returns OfflineMode from
    ''' the first one whose runtime type name is exactly "Package". Returns False for a null
    ''' manager, an unsited manager, or no such component.
    ''' </summary>
    Protected Function IsPackageInOfflineMode(
          manager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager) As Boolean

        If manager Is Nothing Then
            Return False
        End If

        If Not manager.Site Is Nothing Then
            For Each cComponent As System.ComponentModel.IComponent In manager.Site.Container.Components
                If cComponent.GetType.Name = "Package" Then
                    Return CType(cComponent, Microsoft.SqlServer.Dts.Runtime.Package).OfflineMode
                End If
            Next
        End If

        Return False

    End Function

    ''' <summary>
    ''' Looks up the attribute on the concrete runtime type with inherit False, so the derived class
    ''' must carry the attribute itself; otherwise attr is Nothing and the next line throws.
    ''' </summary>
    Protected Sub SetComponentVersion()
        Dim attr As DtsPipelineComponentAttribute = DirectCast(Attribute.GetCustomAttribute(Me.GetType(), GetType(DtsPipelineComponentAttribute), False), DtsPipelineComponentAttribute)
        Me.ComponentMetaData.Version = attr.CurrentVersion
    End Sub

    ''' <summary>
    ''' Does the same attribute lookup as SetComponentVersion but only returns the number, leaving
    ''' the metadata untouched.
    ''' </summary>
    Protected Function GetComponentVersion() As Integer
        Dim attr As DtsPipelineComponentAttribute = DirectCast(Attribute.GetCustomAttribute(Me.GetType(), GetType(DtsPipelineComponentAttribute), False), DtsPipelineComponentAttribute)
        Return attr.CurrentVersion
    End Function


    ''' <summary>
    ''' Applies XML mapping text stored in the named custom property to the first input, then
    ''' removes the property, so the same text is applied once only. An empty value leaves the
    ''' property in place and changes nothing.
    ''' </summary>
    Protected Sub UpdateColumnMappingsToColumnProperties(columnPropertiesName As String)

        Dim columnPropertiesProperty As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection(columnPropertiesName)

        If Not columnPropertiesProperty Is Nothing Then
            If Not String.IsNullOrEmpty(columnPropertiesProperty.Value.ToString) Then
                Dim mappings As IList(Of ColumnMapping) = SharedMethods.ConvertXMLIntoMappings(columnPropertiesProperty.Value.ToString)
                ' The value is cleared before the loop, so it is already empty if a later step
                ' throws.
                columnPropertiesProperty.Value = String.Empty

                Dim inputCols As IDTSVirtualInput100 = Me.ComponentMetaData.InputCollection(0).GetVirtualInput
                Dim input As IDTSInput100 = Me.ComponentMetaData.InputCollection(0)
                ' Rebuilds the external columns from scratch; any destination not named by a
                ' mapping disappears.
                input.ExternalMetadataColumnCollection.RemoveAll()

                For Each mapping As ColumnMapping In mappings
                    Dim col As IDTSInputColumn100 = Me.ComponentMetaData.InputCollection(0).InputColumnCollection(mapping.InputColumn)

                    'lookup external column
                    If mapping.DestinationColumn = "<ignore>" Then
                        ' A "<ignore>" destination deselects the column and gives it no external
                        ' column or custom properties.
                        SetUsageType(input.ID, inputCols, col.LineageID, DTSUsageType.UT_IGNORED)
                    Else
                        Dim extColumn As IDTSExternalMetadataColumn100
                        Dim newColumn As IDTSExternalMetadataColumn100

                        ' The name indexer throws when no such column exists, and the Catch then
                        ' creates one with the input column's type, length, precision, scale and
                        ' code page. For example, if two input columns map to "Amount", the first
                        ' creates it and the second links to the same column.
                        Try
                            extColumn = input.ExternalMetadataColumnCollection(mapping.DestinationColumn)
                            col.ExternalMetadataColumnID = extColumn.ID
                        Catch ex As Exception
                            newColumn = input.ExternalMetadataColumnCollection.New()
                            newColumn.Name = mapping.DestinationColumn
                            newColumn.DataType = col.DataType
                            newColumn.Length = col.Length
                            newColumn.Precision = col.Precision
                            newColumn.Scale = col.Scale
                            newColumn.CodePage = col.CodePage
                            col.ExternalMetadataColumnID = newColumn.ID
                        End Try

                        'add custom properties to the input column
                        SharedMethods.CreateCustomPropertyInCollection(col.CustomPropertyCollection, "DestinationColumn", "Destination column name", "", "", True, False).Value = mapping.DestinationColumn
                        ' These three properties are what CreateColumnMappingsFromMetadata reads
                        ' back later.
                        SharedMethods.CreateCustomPropertyInCollection(col.CustomPropertyCollection, "IsKeyColumn", "Is Column A Key", "", "", True, False).Value = mapping.IsKey
                        SharedMethods.CreateCustomPropertyInCollection(col.CustomPropertyCollection, "IsIdentityColumn", "Is Column An Identity Column", "", "", True, False).Value = mapping.IsDestinationIdentity
                    End If
                Next

                'remove the property from the custom properties
                Me.ComponentMetaData.CustomPropertyCollection.RemoveObjectByID(columnPropertiesProperty.ID)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs "select * from &lt;table&gt; where 1=0" with SchemaOnly and KeyInfo, so no rows are
    ''' fetched. It returns the reader's schema table, one row per destination column. The
    ''' connection name is used only to build the command through its manager.
    ''' </summary>
    Protected Function GetDestinationSchemaTable(tableName As String, connectionName As String, connection As System.Data.Common.DbConnection) As DataTable


        Dim manager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = GetConnectionManager(connectionName)
        Dim schema As String = String.Format("select * from {0} where 1=0", SharedMethods.FixTableName(tableName))
        Dim reader As System.Data.Common.DbDataReader
        Dim cmd As System.Data.Common.DbCommand = SharedMethods.GetCommand(manager, schema, connection, 0)
        reader = cmd.ExecuteReader(System.Data.CommandBehavior.SchemaOnly Or System.Data.CommandBehavior.KeyInfo)
        Dim dt As DataTable = reader.GetSchemaTable()
        reader.Close()
        Return dt

    End Function

    ''' <summary>
    ''' connectionIndex is an Object, so it may be a position or a name in the runtime connection
    ''' collection. An empty slot throws instead of returning Nothing.
    ''' </summary>
    Protected Function GetConnectionManager(connectionIndex As Object) As Microsoft.SqlServer.Dts.Runtime.ConnectionManager

        If Not ComponentMetaData.RuntimeConnectionCollection(connectionIndex) Is Nothing Then
            Return SharedMethods.GetConnectionManagerFromRuntimeConnection(connectionIndex, Me.ComponentMetaData)
        End If

        Throw New Exception("No runtime connection was found")
    End Function


    ''' <summary>
    ''' Sends to FireInformation only while DebugMode is True; FireAgain is passed through
    ''' unchanged.
    ''' </summary>
    Protected Sub FireDebugInformation(ByVal InformationCode As Integer, ByVal SubComponent As String, ByVal Description As String, ByVal HelpFile As String, ByVal HelpContext As Integer, ByRef FireAgain As Boolean)
        If DebugMode Then ComponentMetaData.FireInformation(InformationCode, SubComponent, Description, HelpFile, HelpContext, FireAgain)
    End Sub

    ''' <summary>
    ''' Chooses between two paths by CreationName. A name containing "ADO" (case-sensitive) or
    ''' exactly "SQLMOBILE" goes through AcquireConnection(tx). Any other name treats InnerObject as
    ''' a database-parameters manager and casts its schema connection to OleDbConnection, and that
    ''' cast throws if the type differs. A Nothing result from either path is turned into an
    ''' exception below.
    ''' </summary>
    Protected Function GetConnectionFromConnectionManager(tx As Object, manager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager, Optional checkSqlVersion As Boolean = True) As System.Data.Common.DbConnection
        If manager Is Nothing Then
            Return Nothing
        End If

        Dim conn As System.Data.Common.DbConnection = Nothing

        FireDebugInformation(0, Me.ComponentMetaData.Name, "Checking manager creation name", "", 0, False)
        If manager.CreationName.Contains("ADO") Or manager.CreationName.Equals("SQLMOBILE", System.StringComparison.Ordinal) Then
            FireDebugInformation(0, Me.ComponentMetaData.Name, "Convert manager inner object to ConnectionManagerAdoNet", "", 0, False)
            Try
                FireDebugInformation(0, Me.ComponentMetaData.Name, "Convert manager.AcquireConnection(tx) to SqlConnection", "", 0, False)
                ' TryCast gives Nothing when the acquired object is not a DbConnection, and the
                ' check after the If then reports it.
                conn = TryCast(manager.AcquireConnection(tx), System.Data.Common.DbConnection)
            Catch ex As System.Runtime.InteropServices.COMException
                ' Only a COMException whose message holds this code becomes a login error. Any
                ' other COMException is swallowed, leaving conn Nothing.
                If ex.Message.Contains("0x80131904") Then
                    Throw New Exception("Could not login to selected server for connection manager " & manager.Name)
                End If
            End Try
        Else
            FireDebugInformation(0, Me.ComponentMetaData.Name, "Convert manager innerobject to IDTSConnectionManagerDatabaseParametersXX", "", 0, False)
            Dim cmParam As IDTSConnectionManagerDatabaseParameters100 = DirectCast(manager.InnerObject, IDTSConnectionManagerDatabaseParameters100)

            FireDebugInformation(0, Me.ComponentMetaData.Name, "Convert cmParam.GetConnectionForSchema() to OleDbConnection", "", 0, False)
            conn = DirectCast(cmParam.GetConnectionForSchema(), System.Data.OleDb.OleDbConnection)
        End If
        If conn Is Nothing Then
            FireDebugInformation(0, Me.ComponentMetaData.Name, "SQLConnection is nothing", "", 0, False)
            Throw New Exception(String.Format("Could not open connection using the {0} connection manager", manager.Name))
        End If

        ' Example: "11.0.2100.60" is cut at the first dot to "11", and 11 ≥ 9 passes; "8.00.2039"
        ' gives 8 and fails. Any other failure is swallowed, such as a query error, a string
        ' without a dot or a non-numeric prefix, so this check blocks only when it reads an older
        ' version.
        If checkSqlVersion Then
            Try
                FireDebugInformation(0, Me.ComponentMetaData.Name, "Checking SqlVersion", "", 0, False)
                Dim cmd As System.Data.Common.DbCommand = SharedMethods.GetCommand(manager, "select SERVERPROPERTY('productversion') as ProductVersion", conn, 0)
                ' The connection is opened here if closed. With checkSqlVersion False, it is
                ' returned in whatever state acquiring left it.
                If conn.State = System.Data.ConnectionState.Closed Then conn.Open()
                FireDebugInformation(0, Me.ComponentMetaData.Name, "Command Execute Scalar", "", 0, False)
                Dim exec As Object = cmd.ExecuteScalar()
                If Not exec Is Nothing Then
                    FireDebugInformation(0, Me.ComponentMetaData.Name, "Convert.ToByte", "", 0, False)
                    If Convert.ToByte(Left(exec.ToString(), exec.ToString().IndexOf("."))) < MinimumSqlVersion Then
                        Throw New Exception("The minimum version of SQL Server required to run this component is SQL Server 2005.")
                    End If
                End If

            Catch ex As Exception
                ' The rethrow is recognised by message text, so changing the wording of the
                ' version message would make it swallowed.
                If ex.Message.Contains("minimum version") Then
                    Throw
                End If
            End Try

        End If


        FireDebugInformation(0, Me.ComponentMetaData.Name, "Returning sqlconnection", "", 0, False)
        Return conn

    End Function


    ''' <summary>
    ''' Returns Nothing when the manager's connection string is empty or cannot be read. A missing
    ''' runtime connection still throws from GetConnectionManager.
    ''' </summary>
    Protected Function GetConnection(tx As Object, connectionNameProperty As String, Optional checkSqlVersion As Boolean = True) As System.Data.Common.DbConnection

        Dim manager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = GetConnectionManager(connectionNameProperty)
        Try
            If String.IsNullOrEmpty(manager.ConnectionString) Then
                Return Nothing
            End If
        Catch
            Return Nothing
        End Try

        Return GetConnectionFromConnectionManager(tx, manager, checkSqlVersion)

    End Function


    ''' <summary>
    ''' Clears the inputs, outputs, custom properties and runtime connections, so the caller must
    ''' recreate everything it needs afterwards.
    ''' </summary>
    Protected Sub ResetComponent()
        Me.RemoveAllInputsOutputsAndCustomProperties()
        Me.ComponentMetaData.RuntimeConnectionCollection.RemoveAll()
    End Sub


    Public Overrides Sub PrimeOutput(outputs As Integer, outputIDs() As Integer, buffers() As PipelineBuffer)
        MyBase.PrimeOutput(outputs, outputIDs, buffers)
    End Sub

    ''' <summary>
    ''' Does not call the base class. Columns already selected keep their usage type, and only the
    ''' missing ones are added as read-only. Example: with upstream A, B and C and input column A
    ''' set to read-write, B and C are added and A is left alone.
    ''' </summary>
    Public Overrides Sub ReinitializeMetaData()
        If AlwaysUseAllVirtualInputColumns Then
            If ComponentMetaData.InputCollection.Count > 0 Then
                Dim inputCols As IDTSVirtualInput100 = ComponentMetaData.InputCollection(0).GetVirtualInput
                Dim input As IDTSInput100 = ComponentMetaData.InputCollection(0)

                For Each vcol As IDTSVirtualInputColumn100 In inputCols.VirtualInputColumnCollection
                    Dim inputColExists As Boolean = False
                    For Each inputCol As IDTSInputColumn100 In input.InputColumnCollection
                        If vcol.LineageID = inputCol.LineageID Then
                            inputColExists = True
                            Exit For
                        End If
                    Next

                    If Not inputColExists Then
                        Dim inputCol As IDTSInputColumn100 = SetUsageType(input.ID, inputCols, vcol.LineageID, DTSUsageType.UT_READONLY)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Yields one mapping for every input column, including unselected destinations, which default
    ''' to "&lt;ignore&gt;". The identity and key flags default to False when their properties are
    ''' absent. The Catch only rethrows.
    ''' </summary>
    Protected Function CreateColumnMappingsFromMetadata() As List(Of ColumnMapping)
        Dim mappings As New List(Of ColumnMapping)

        Try
            For Each col As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
                Dim mapping As New ColumnMapping
                mapping.InputColumn = col.Name
                mapping.DestinationColumn = SharedMethods.GetCustomPropertyValueInCollection(col.CustomPropertyCollection, "DestinationColumn", "<ignore>").ToString
                mapping.IsDestinationIdentity = CType(SharedMethods.GetCustomPropertyValueInCollection(col.CustomPropertyCollection, "IsIdentityColumn", False), Boolean)
                mapping.IsKey = CType(SharedMethods.GetCustomPropertyValueInCollection(col.CustomPropertyCollection, "IsKeyColumn", False), Boolean)
                mappings.Add(mapping)
            Next
        Catch ex As Exception
            Throw
        End Try

        Return mappings
    End Function

    ''' <summary>
    ''' Includes only columns whose UseAsUpdateMatchColumn property is non-empty, and takes the
    ''' destination from UpdateMethodDestinationColumn when set. Exceptions are swallowed, keeping
    ''' what was collected, and an empty result becomes Nothing, so callers must test for Nothing
    ''' rather than Count.
    ''' </summary>
    Protected Function CreateUpdateMappingsFromMetadata() As List(Of ColumnMapping)
        Dim mappings As New List(Of ColumnMapping)

        Try
            For Each col As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
                Dim usesane As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(col.CustomPropertyCollection, "UseAsUpdateMatchColumn")
                If Not usesane Is Nothing Then
                    If Not String.IsNullOrEmpty(usesane.Value.ToString) Then
                        Dim mapping As New ColumnMapping
                        mapping.InputColumn = col.Name

                        Dim upmeth As IDTSCustomProperty100 = SharedMethods.GetCustomPropertyInCollection(col.CustomPropertyCollection, "UpdateMethodDestinationColumn")
                        If Not upmeth Is Nothing Then
                            If Not String.IsNullOrEmpty(upmeth.Value.ToString) Then
                                mapping.DestinationColumn = upmeth.Value.ToString
                            End If
                        End If


                        mappings.Add(mapping)
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
        If mappings.Count = 0 Then mappings = Nothing
        Return mappings
    End Function

    ''' <summary>
    ''' A value of only whitespace counts as no value, as does a Nothing property or value.
    ''' </summary>
    Protected Function DoesPropertyHaveValue(customProperty As IDTSCustomProperty100) As Boolean
        If Not customProperty Is Nothing Then
            If Not customProperty.Value Is Nothing Then
                Return customProperty.Value.ToString.Trim.Length > 0
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Converts the value to the runtime type of the variable's current value, so "42" written to
    ''' an Int32 variable becomes 42. If conversion fails, or the current value is Nothing so
    ''' GetType throws, the raw value is stored. The lock is released in Finally, even when the
    ''' assignment fails.
    ''' </summary>
    Protected Sub SetVariable(variableName As String, objval As Object)
        Dim var As IDTSVariables100 = Nothing
        VariableDispenser.LockOneForWrite(variableName, var)
        Try
            Dim newval As Object
            Try
                newval = Convert.ChangeType(objval, var(0).Value.GetType)
            Catch invex As Exception
                newval = objval
            End Try
            var(0).Value = newval
        Finally
            var.Unlock()
        End Try
    End Sub

    ''' <summary>
    ''' Locks for read, fetches the collection, takes its first entry, then releases the lock.
    ''' </summary>
    Protected Function GetVariable(variableName As String) As IDTSVariable100
        Dim var As IDTSVariables100 = Nothing
        VariableDispenser.LockForRead(variableName)
        VariableDispenser.GetVariables(var)
        Dim val As IDTSVariable100 = var(0)
        var.Unlock()
        Return val
    End Function

    ''' <summary>
    ''' Reads the value while the read lock is held, then releases it.
    ''' </summary>
    Protected Function GetVariableValue(variableName As String) As Object
        Dim var As IDTSVariables100 = Nothing
        VariableDispenser.LockForRead(variableName)
        VariableDispenser.GetVariables(var)
        Dim val As Object = var(0).Value
        var.Unlock()
        Return val
    End Function

    ''' <summary>
    ''' Calls SetUsageType read-only for every upstream column, so columns already selected are also
    ''' set back to read-only, unlike ReinitializeMetaData.
    ''' </summary>
    Protected Sub SetupInputColumnsFromVirtualInput(ByVal inputMain As IDTSInput100)
        Dim vInput As IDTSVirtualInput100 = inputMain.GetVirtualInput()
        For Each vInputCol As IDTSVirtualInputColumn100 In vInput.VirtualInputColumnCollection
            Dim inputCol As IDTSInputColumn100 = SetUsageType(inputMain.ID, vInput, vInputCol.LineageID, DTSUsageType.UT_READONLY)
        Next
    End Sub

    ''' <summary>
    ''' Records every external column with its ID and name. Linked ones also get their input column
    ''' and the relationship properties; unlinked ones keep default input fields, so InputColumnID
    ''' stays at its default.
    ''' </summary>
    Protected Function GetCurrentColumnMappings() As List(Of ExternalColumnMapping)
        Dim mappings As New List(Of ExternalColumnMapping)

        For Each outputCol As IDTSExternalMetadataColumn100 In ComponentMetaData.InputCollection(0).ExternalMetadataColumnCollection
            Dim mapping As New ExternalColumnMapping
            mapping.ExternalColumnID = outputCol.ID
            mapping.ExternalColumnName = outputCol.Name
            Dim inputCol As IDTSInputColumn100 = FindInputColumnByExternalID(outputCol.ID)

            If Not inputCol Is Nothing Then
                mapping.InputColumnID = inputCol.ID
                mapping.InputColumnName = inputCol.Name
                mapping.RelationshipName = SharedMethods.GetCustomPropertyValueInCollection(outputCol.CustomPropertyCollection, "RelationshipName", String.Empty).ToString
                mapping.ReferenceObject = SharedMethods.GetCustomPropertyValueInCollection(outputCol.CustomPropertyCollection, "ReferenceType", String.Empty).ToString
                mapping.RelationshipExternalID = SharedMethods.GetCustomPropertyValueInCollection(outputCol.CustomPropertyCollection, "ExternalID", String.Empty).ToString
                mapping.ReferenceAvailableFields = SharedMethods.GetCustomPropertyValueInCollection(outputCol.CustomPropertyCollection, "AvailableRefFields", String.Empty).ToString
            End If

            mappings.Add(mapping)
        Next

        Return mappings
    End Function

    ''' <summary>
    ''' Returns the first input column linked to the external column ID, or Nothing when none is
    ''' linked.
    ''' </summary>
    Protected Function FindInputColumnByExternalID(columnId As Integer) As IDTSInputColumn100

        For Each incol As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
            If incol.ExternalMetadataColumnID = columnId Then
                Return incol
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Matches external columns to the snapshot by name rather than ID. A mapping that had an input
    ''' column writes its ExternalID property and links every input column with the stored input
    ''' name. A mapping without one unlinks input columns whose name equals the external column's
    ''' name.
    ''' </summary>
    Protected Sub RemapColumnMappings(columnMappings As List(Of ExternalColumnMapping))

        For Each col As IDTSExternalMetadataColumn100 In ComponentMetaData.InputCollection(0).ExternalMetadataColumnCollection
            For Each mapping As ExternalColumnMapping In columnMappings
                If mapping.ExternalColumnName = col.Name Then
                    If mapping.InputColumnID > 0 Then
                        SharedMethods.SetCustomPropertySafe("ExternalID", mapping.RelationshipExternalID, col.CustomPropertyCollection, False)
                        For Each inputCol As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
                            If inputCol.Name = mapping.InputColumnName Then
                                inputCol.ExternalMetadataColumnID = col.ID
                            End If
                        Next
                    Else
                        For Each inputCol As IDTSInputColumn100 In ComponentMetaData.InputCollection(0).InputColumnCollection
                            If inputCol.Name = mapping.ExternalColumnName Then
                                inputCol.ExternalMetadataColumnID = 0
                            End If
                        Next
                    End If
                End If
            Next

        Next
    End Sub

    Protected Function ReplaceVariablesInSql(sql As String, variables As IDTSVariableDispenser100, Optional converttoUtcDates As Boolean = False) As String
        Dim re As New Regex("<@([\$a-zA-Z0-9_]+::[a-zA-Z0-9_]+)(,([a-zA-Z]+))?>")
        Dim m As MatchCollection = re.Matches(sql)
        For Each mt As Match In m
            Dim varname As String = mt.Groups(1).Value
            Dim sval As String = String.Empty
            Dim doReplace As Boolean = True
            Dim var As IDTSVariable100 = GetVariable(varname)

            If mt.Groups.Count > 3 Then
                Select Case mt.Groups(3).Value
                    Case Else
                        ' A missing flag group has an empty Value, so doReplace stays True. A word
                        ' that is not a boolean makes Convert.ToBoolean throw FormatException.
                        If mt.Groups(3).Value.Length > 0 Then
                            doReplace = Convert.ToBoolean(mt.Groups(3).Value)
                        End If
                End Select
            End If

            If doReplace Then
                sval = GetVariableValue(varname).ToString().Replace("'", "''")
            Else
                sval = GetVariableValue(varname).ToString()
            End If

            ' Dates are written as yyyy-MM-ddTHH:mm:ssZ. With converttoUtcDates they are shifted
            ' to UTC first; otherwise the local clock time gets the Z suffix unchanged.
            If var.DataType = TypeCode.DateTime OrElse ((Not var.Value Is Nothing) AndAlso TypeOf var.Value Is Date) Then
                'setup any dates to be in UTC with the zulu at the end
                If converttoUtcDates Then
                    Dim d As Date = Convert.ToDateTime(sval)
                    d = d.ToUniversalTime()
                    sval = d.ToString("yyyy-MM-ddTHH:mm:ssZ")
                Else
                    Dim d As Date = Convert.ToDateTime(sval)
                    sval = d.ToString("yyyy-MM-ddTHH:mm:ssZ")
                End If
            End If

            ' The placeholder text is used as a regex pattern with "$" escaped, and "$" in the
            ' value is doubled so it stays literal. This replaces every copy of the placeholder at
            ' once, so later duplicate matches find nothing left.
            sql = Regex.Replace(sql, mt.Value.Replace("$", "\$"), sval.Replace("$", "$$"))
        Next
        Return sql
    End Function

    ''' <summary>
    ''' Fires an error with code 0 in the component's name; the cancel flag it returns is discarded.
    ''' </summary>
    Public Sub PostError(message As String)
        Dim cancel As Boolean = False
        ComponentMetaData.FireError(0, ComponentMetaData.Name, message, "", 0, cancel)
    End Sub

    Public Sub PostWarning(message As String)
        ComponentMetaData.FireWarning(0, ComponentMetaData.Name, message, "", 0)
    End Sub

    ''' <summary>
    ''' Looks in the selected input columns first, then among upstream columns. A column found only
    ''' upstream is selected read-only as a side effect. Returns -1 when neither has the name.
    ''' </summary>
    Protected Function GetLineageIdFromColumnName(columnName As String) As Integer


        Dim inputCols As IDTSInput100 = Me.ComponentMetaData.InputCollection(0)
        Dim col As IDTSInputColumn100 = SharedMethods.GetInputColumnByName(inputCols.InputColumnCollection, columnName)

        If Not col Is Nothing Then
            Return col.LineageID
        End If

        Dim vInput As IDTSVirtualInput100 = inputCols.GetVirtualInput()
        Dim vcol As IDTSVirtualInputColumn100 = SharedMethods.GetVirtualInputColumnByName(vInput.VirtualInputColumnCollection, columnName)

        If Not vcol Is Nothing Then
            SetUsageType(inputCols.ID, vInput, vcol.LineageID, DTSUsageType.UT_READONLY)
            Return vcol.LineageID
        End If

        Return -1
    End Function

    ''' <summary>
    ''' Uses the same two-step lookup as GetLineageIdFromColumnName but selects nothing, so it has
    ''' no side effect.
    ''' </summary>
    Protected Function DoesLineageIdExist(lineageId As Integer) As Boolean

        Dim inputCols As IDTSInput100 = Me.ComponentMetaData.InputCollection(0)
        Dim col As IDTSInputColumn100 = SharedMethods.GetInputColumnByLineageId(inputCols.InputColumnCollection, lineageId)

        If Not col Is Nothing Then
            Return True
        Else
            Dim vInput As IDTSVirtualInput100 = inputCols.GetVirtualInput()
            Dim vcol As IDTSVirtualInputColumn100 = SharedMethods.GetVirtualInputColumnByLineageId(vInput.VirtualInputColumnCollection, lineageId)

            If Not vcol Is Nothing Then
                Return True
            End If
        End If

        Return False
    End Function

End Class
