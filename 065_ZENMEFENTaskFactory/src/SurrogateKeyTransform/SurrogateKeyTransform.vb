' Adds a generated integer key to every row of an SSIS data flow, using a transform with one
' synchronous input and output, and can also add a column holding the key the next row would get.
' Design-time members build the input, output, columns and custom properties, validate them, and
' reshape the columns when settings change. PerformUpgrade adds the properties introduced in
' version 2. At run time PreExecute reads the seed, increment and limits, ProcessInput stamps each
' row and handles the maximum value, and PostExecute writes the final counter back. In database
' mode the counter lives in one storage-table row selected by RowIdentifier; AcquireStoredValue
' reads or inserts it and UpdateCurrentIncrementValue changes it, and shared counters reserve
' blocks of keys so several components can draw from one row.
#Region "Imports"

Imports System.Data.Common
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports System.Data.SqlClient
Imports System.ComponentModel

#End Region

Namespace SurrogateKeyTransform

    <EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
    <DtsPipelineComponent(DisplayName:="TF Surrogate Key Transform",
                          Description:="The surrogate key transform adds a unique identifier to your source.",
                          IconResource:="ZENMEFEN.TaskFactory.SurrogateKey.ico",
                          ComponentType:=ComponentType.Transform, CurrentVersion:=2,
                          UITypeName:="ZENMEFEN.TaskFactory.SurrogateKeyTransform.UI.SurrogateKeyTransformUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39")>
    Partial Public Class SurrogateKeyTransform
        Inherits BasePipelineComponent

#Region "Variables"

        Private _debugMode As Boolean
        Dim cls As ArrayList
        ''' <summary>
        ''' Seed value resolved in PreExecute from the KeySeed property or a variable. It is the
        ''' first key when no stored row exists, and PostExecute writes it back when
        ''' ResetSeedValueAfterRun is set.
        ''' </summary>
        Private _storedKeyValue As Int64
        ''' <summary>
        ''' Step added between consecutive keys, from KeyIncrement as literal text or through a
        ''' variable.
        ''' </summary>
        Private _increment As Integer
        ''' <summary>
        ''' Key that the next processed row receives. It starts at the seed, is replaced by the
        ''' stored CurrentValue in database mode, and advances by _increment per row.
        ''' </summary>
        Private _nextAvailableID As Int64

        ''' <summary>
        ''' Buffer index of the key column (output column 0), resolved from its lineage ID in
        ''' PreExecute.
        ''' </summary>
        Private _keycolumnInt As Integer

        ''' <summary>
        ''' Buffer index of the optional current-value column (output column 1); -1 means that
        ''' column does not exist and ProcessInput skips it.
        ''' </summary>
        Private _cachedNextValueOutputColumn As Integer = -1

        ''' <summary>
        ''' When true, the stored counter is shared across components: blocks of keys are reserved
        ''' in the table instead of writing the counter once per buffer.
        ''' </summary>
        Private _IsShared As Boolean

        ''' <summary>
        ''' Number of keys per reserved block in shared mode. The block's width in counter units is
        ''' this times _increment, and PreExecute replaces zero or negative values with 1000.
        ''' </summary>
        Private _NumberOfCachedValues As Int64

        ''' <summary>
        ''' Storage connection obtained in AcquireConnections; the database methods open it as
        ''' needed and close it again after each use.
        ''' </summary>
        Private _connection As DbConnection

        Private _connectionAcquired As Boolean

        ''' <summary>
        ''' Backing field for CurrentExecutionMode. Its getter normally refreshes it from the
        ''' ExecutionMode custom property.
        ''' </summary>
        Private _executionMode As Enums.SurrogateKeyExecutionMode = Enums.SurrogateKeyExecutionMode.ResetCounter

        ' id of the row of which to count next value
        Private _rowIdentifier As String = String.Empty

        ''' <summary>
        ''' Storage table name from StorageTableName, passed through SharedMethods.FixTableName
        ''' before it goes into SQL.
        ''' </summary>
        Private _storageTable As String = String.Empty

        ''' <summary>
        ''' Chooses DT_I8 over DT_I4 for the output columns. ReinitializeMetaData sets it when
        ''' MaxValue exceeds Int32.MaxValue.
        ''' </summary>
        Private _keyBasedOnInt8 As Boolean
        Private _overwrite As Boolean

        ''' <summary>
        ''' Name given to output column 0, refreshed from the KeyColumnName property in
        ''' ReinitializeMetaData.
        ''' </summary>
        Private _keyColumnName As String = "SK_COLUMN"
        ''' <summary>
        ''' Fixed name given to output column 1 when UseCurrentValueOutput adds it.
        ''' </summary>
        Private _keyCurrentValueColumnName As String = "CURRVAL"

        ''' <summary>
        ''' Largest key allowed, from MaxValue. ProcessInput and CheckForMaxValue compare the
        ''' counter against it.
        ''' </summary>
        Private _maxValue As Int64 = 0
        ''' <summary>
        ''' Whether reaching _maxValue restarts the counter at _resetCounterStartValue (true) or
        ''' stops keying and fails the run (false).
        ''' </summary>
        Private _cycleValue As Boolean = True
        ''' <summary>
        ''' Restart value after a wrap, read from the CycleStartValue property.
        ''' </summary>
        Private _resetCounterStartValue As Int64 = 0
        Private _resetSeedValueAfterRun As Boolean = False

        ''' <summary>
        ''' Set when the maximum is passed with cycling off. Later rows are skipped, and
        ''' ProcessInput throws at the end of the rowset.
        ''' </summary>
        Private _cycleOccurred As Boolean = False

        ''' <summary>
        ''' Highest counter value of the block this component has reserved in shared mode. Zero
        ''' means no block is held, and ProcessCachedValue then fetches one.
        ''' </summary>
        Private _NHighestValue As Int64

        Private _persistedExecutionMode As Boolean

        ''' <summary>
        ''' Transaction handed to AcquireConnections. AcquireStoredValue reuses it when it acquires
        ''' the connection itself, and block fetches start their own transaction only when it is
        ''' Nothing.
        ''' </summary>
        Private _transaction As Object

#End Region

#Region "Properties"

        ''' <summary>
        ''' Unless _persistedExecutionMode is set, the getter re-reads the ExecutionMode custom
        ''' property on every access, so a value assigned through the setter lasts only until the
        ''' next read.
        ''' </summary>
        Private Property CurrentExecutionMode() As Enums.SurrogateKeyExecutionMode
            Set(ByVal value As Enums.SurrogateKeyExecutionMode)
                _executionMode = value
            End Set
            Get
                If _persistedExecutionMode Then
                    Return _executionMode
                End If
                Dim prop As IDTSCustomProperty100
                prop = ComponentMetaData.CustomPropertyCollection("ExecutionMode")
                _executionMode = prop.Value
                Return _executionMode
            End Get
        End Property

#End Region

#Region "Methods"

#Region "Overrides"

        ''' <summary>
        ''' This method is called once at design time when object is instantiated.
        ''' To recreate this call in design time the component must be removed and
        ''' re-added to the DTF Task.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub ProvideComponentProperties()

            ' Clears any earlier inputs, outputs, properties and connections first, so running
            ' this again rebuilds the component from scratch.
            RemoveAllInputsOutputsAndCustomProperties()
            ComponentMetaData.UsesDispositions = True
            ComponentMetaData.RuntimeConnectionCollection.RemoveAll()

            Dim input As IDTSInput100 = ComponentMetaData.InputCollection.New()
            input.Name = "SurrogateKeyInput"
            ' Any row error fails the whole component; no error output is built.
            input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent

            Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection.New()
            output.Name = "SurrogateKeyOutput"
            ' Synchronous output: rows stay in the input buffer and the new columns are added to
            ' it. A nonzero exclusion group means every row must be sent on with DirectRow, as
            ' ProcessInput does.
            output.SynchronousInputID = input.ID
            output.ExclusionGroup = 1

            ' Runs before the custom properties exist, so the key column gets the default name
            ' SK_COLUMN and DT_I4, since _keyBasedOnInt8 is still false.
            AddKeyColumn()
            AddCustomProperties()
            ComponentMetaData.Name = "TF Surrogate Key Transform"
            ComponentMetaData.Description = "The surrogate key transform adds a unique identifier to your source."
            ComponentMetaData.ContactInfo = "Surrogate Key Transform;Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.examplesoft.example;support@examplesoft.example"
            ' Stamps the current component version, so PerformUpgrade on a new component finds
            ' nothing to upgrade.
            SetComponentVersion()

        End Sub

        ''' <summary>
        ''' Default method for the component.  If your component performs runtime validation 
        ''' of a component this is the place to do it.  This allows you to return a more specific
        ''' error than the default "There were errors during task validation".  
        ''' 
        ''' This method is only called at design time and is called after ReinitializeMetaData()
        ''' so it is safe to assume that any values you want to validate are at default values.
        ''' </summary>
        ''' <returns>Valid or Invalid depending on the validation of the underlying logic.</returns>
        ''' <remarks>You should return Invalid only if you are certain that there is a 
        ''' problem that would not allow this component to execute.  In almost all cases
        ''' your Validate method should return an Warning rather than a Failure (Invalid).
        ''' Returning a Failure implies that execution will not succeed at run time.  
        ''' </remarks>
        Public Overrides Function Validate() As DTSValidationStatus

            ' Checks run in a fixed order and the first failure returns at once, so only one error
            ' message is raised per validation.
            If Not (ComponentMetaData.AreInputColumnsValid) Then
                Return DTSValidationStatus.VS_ISBROKEN
            End If

            ''If ColumnId is not set then this is an error and must be fixed before validation will pass.
            Dim columnIdProp As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("KeyColumnName")
            If Not DoesPropertyHaveValue(columnIdProp) Then
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "The output column name is missing.", "", 0, Nothing)
                Return DTSValidationStatus.VS_NEEDSNEWMETADATA
            End If

            Dim incrementSource As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("KeyIncrementSource")
            If Not DoesPropertyHaveValue(incrementSource) Then
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "The increment source is missing.", "", 0, Nothing)
                Return DTSValidationStatus.VS_NEEDSNEWMETADATA
            End If

            Dim increment As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("KeyIncrement")
            If Not DoesPropertyHaveValue(increment) Then
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "The increment value is missing.", "", 0, Nothing)
                Return DTSValidationStatus.VS_NEEDSNEWMETADATA
            End If

            ' Column count must match UseCurrentValueOutput. When the flag is off but two columns
            ' exist, VS_NEEDSNEWMETADATA makes the designer call ReinitializeMetaData, which
            ' removes column 1.
            If Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("UseCurrentValueOutput").Value) Then
                If ComponentMetaData.OutputCollection(0).OutputColumnCollection.Count < 2 Then
                    ComponentMetaData.FireError(0, ComponentMetaData.Name, "CurrentValue column is missing.", "", 0, Nothing)
                    Return DTSValidationStatus.VS_ISBROKEN
                End If
            Else
                If ComponentMetaData.OutputCollection(0).OutputColumnCollection.Count = 2 Then
                    Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                End If
            End If


            Dim keyMaxValue As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("MaxValue")
            If keyMaxValue IsNot Nothing Then
                If keyMaxValue.Value IsNot Nothing Then
                    _maxValue = Convert.ToInt64(keyMaxValue.Value)
                End If
            End If

            ' MaxValue defaults to Integer.MaxValue, so a negative value can only come from an
            ' explicit setting.
            If _maxValue < 0 Then
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "The max value cannot be negative.", "", 0, Nothing)
                Return DTSValidationStatus.VS_NEEDSNEWMETADATA
            End If

            For Each col As IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection
                ' A maximum above Int32.MaxValue needs 64-bit columns; returning
                ' VS_NEEDSNEWMETADATA lets ReinitializeMetaData widen any DT_I4 column to DT_I8.
                If _maxValue > Int32.MaxValue AndAlso col.DataType = DataType.DT_I4 Then
                    ComponentMetaData.FireError(0, ComponentMetaData.Name, "Expecting DT_I8 datatype but DT_I4 was used.", "", 0, Nothing)
                    Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                End If
            Next

            Dim executionMode As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("ExecutionMode")

            If Not DoesPropertyHaveValue(executionMode) Then
                ComponentMetaData.FireError(0, ComponentMetaData.Name, "Please select the execution mode (reset or stored in db).", "", 0, Nothing)
                Return DTSValidationStatus.VS_NEEDSNEWMETADATA
            End If

            ' A mode value of 1 only needs a seed and its source. Any other value requires a
            ' storage connection named StorageConnectionName, a table and a row identifier.
            If CInt(executionMode.Value) = 1 Then
                Dim keySeed As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("KeySeed")
                If Not DoesPropertyHaveValue(keySeed) Then
                    ComponentMetaData.FireError(0, ComponentMetaData.Name, "The key value is missing.", "", 0, Nothing)
                    Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                End If

                Dim keySeedSource As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("KeySeedSource")
                If Not DoesPropertyHaveValue(keySeedSource) Then
                    ComponentMetaData.FireError(0, ComponentMetaData.Name, "The key source is missing.", "", 0, Nothing)
                    Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                End If

            Else
                ' ReinitializeMetaData adds the runtime connection entry only in database mode, so
                ' an empty collection here means the metadata has not been refreshed or no
                ' connection was assigned.
                If ComponentMetaData.RuntimeConnectionCollection.Count = 0 Then
                    ComponentMetaData.FireError(0, ComponentMetaData.Name, "A connection manager has not been selected to store the key.", "", 0, Nothing)
                    Return DTSValidationStatus.VS_ISBROKEN

                Else

                    If ComponentMetaData.RuntimeConnectionCollection("StorageConnectionName") Is Nothing Then
                        ComponentMetaData.FireError(0, ComponentMetaData.Name, "A connection manager has not been selected to store the key.", "", 0, Nothing)
                        Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                    End If

                    Dim storageTable As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("StorageTableName")
                    If Not DoesPropertyHaveValue(storageTable) Then
                        ComponentMetaData.FireError(0, ComponentMetaData.Name, "The store table is missing.", "", 0, Nothing)
                        Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                    End If

                    Dim rowIdentifier As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("RowIdentifier")
                    If Not DoesPropertyHaveValue(rowIdentifier) Then
                        ComponentMetaData.FireError(0, ComponentMetaData.Name, "The row identifier is missing.", "", 0, Nothing)
                        Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                    End If

                End If

            End If
            Return DTSValidationStatus.VS_ISVALID
        End Function

        ''' <summary>
        ''' Refuses to remove the input: it fires the error code and then throws, so the component
        ''' always keeps its single input. The other three overrides below do the same for deleting
        ''' outputs and adding inputs or outputs.
        ''' </summary>
        Public Overrides Sub DeleteInput(ByVal inputID As Integer)

            Dim pbCancel As Boolean

            ErrorSupport.FireError(-1071611888, pbCancel)

            Throw New PipelineComponentHResultException(-1071611888)

        End Sub

        Public Overrides Sub DeleteOutput(ByVal outputID As Integer)

            Dim pbCancel As Boolean

            ErrorSupport.FireError(-1071611887, pbCancel)

            Throw New PipelineComponentHResultException(-1071611887)

        End Sub

        Public Overrides Function InsertInput(ByVal insertPlacement As DTSInsertPlacement, ByVal inputID As Integer) As IDTSInput100

            Dim pbCancel As Boolean

            ErrorSupport.FireError(-1071611890, pbCancel)

            Throw New PipelineComponentHResultException(-1071611890)

        End Function

        Public Overrides Function InsertOutput(ByVal insertPlacement As DTSInsertPlacement, ByVal outputID As Integer) As IDTSOutput100

            Dim pbCancel As Boolean

            ErrorSupport.FireError(-1071611889, pbCancel)

            Throw New PipelineComponentHResultException(-1071611889)
        End Function

        Public Overrides Sub OnInputPathAttached(ByVal inputID As Integer)
            ' Reshapes the columns as soon as an upstream path is attached, so the output matches
            ' the current properties.
            ReinitializeMetaData()
        End Sub

        Public Overrides Sub ReinitializeMetaData()

            ' Only the input columns the user selects become part of the input; the transform does
            ' not read any of them.
            AlwaysUseAllVirtualInputColumns = False

            ' Creates the StorageConnectionName runtime connection once. An existing entry is left
            ' in place when the mode changes back.
            If CurrentExecutionMode = Enums.SurrogateKeyExecutionMode.SaveCounterToDatabase Then
                If ComponentMetaData.RuntimeConnectionCollection.Count = 0 Then
                    Dim storageConnection As IDTSRuntimeConnection100 = ComponentMetaData.RuntimeConnectionCollection.New()
                    storageConnection.Name = "StorageConnectionName"
                    storageConnection.Description = "Connection for the storage counter"
                End If
            End If

            Dim keyColumnNameProp As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("KeyColumnName")
            If keyColumnNameProp IsNot Nothing Then
                If keyColumnNameProp.Value IsNot Nothing Then
                    _keyColumnName = Convert.ToString(keyColumnNameProp.Value)
                End If
            End If

            Dim keyMaxValue As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("MaxValue")
            If keyMaxValue IsNot Nothing Then
                If keyMaxValue.Value IsNot Nothing Then
                    _maxValue = Convert.ToInt64(keyMaxValue.Value)
                End If
            End If

            ' _keyBasedOnInt8 is only ever set to true here, so lowering MaxValue afterwards does
            ' not narrow the columns back within the same instance.
            If _maxValue > Int32.MaxValue Then
                _keyBasedOnInt8 = True
            End If

            ' Adds column 1 when the current-value output is switched on, and otherwise removes
            ' whatever column sits at position 1. Any failure during that removal is ignored.
            If Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("UseCurrentValueOutput").Value) Then
                If ComponentMetaData.OutputCollection(0).OutputColumnCollection.Count < 2 Then
                    AddKeyColumnOutput()
                End If
            Else
                Try
                    If ComponentMetaData.OutputCollection(0).OutputColumnCollection.Count > 1 Then
                        Dim currentValueColumn As IDTSOutputColumn100 = ComponentMetaData.OutputCollection(0).OutputColumnCollection(1)
                        ComponentMetaData.OutputCollection(0).OutputColumnCollection.RemoveObjectByID(currentValueColumn.ID)
                    End If
                Catch ex As Exception
                End Try
            End If

            ' Runs after the column set is final, so both columns get their names and a width that
            ' matches _keyBasedOnInt8.
            UpdateOutputColumns()
            MyBase.ReinitializeMetaData()

        End Sub

#End Region

#Region "Design Time"

        ''' <summary>
        ''' Creates output column 0, which receives the key; its width follows _keyBasedOnInt8 at
        ''' the time of the call.
        ''' </summary>
        Private Sub AddKeyColumn()

            Dim keyColumn As IDTSOutputColumn100 = ComponentMetaData.OutputCollection(0).OutputColumnCollection.New()
            keyColumn.Name = _keyColumnName
            If _keyBasedOnInt8 Then
                keyColumn.SetDataTypeProperties(DataType.DT_I8, 0, 0, 0, 0)
            Else
                keyColumn.SetDataTypeProperties(DataType.DT_I4, 0, 0, 0, 0)
            End If

        End Sub

        ''' <summary>
        ''' Creates output column 1, which receives the next key (current key plus increment) for
        ''' each row.
        ''' </summary>
        Private Sub AddKeyColumnOutput()

            Dim currentValueColumn As IDTSOutputColumn100 = ComponentMetaData.OutputCollection(0).OutputColumnCollection.New()
            currentValueColumn.Name = _keyCurrentValueColumnName
            If _keyBasedOnInt8 Then
                currentValueColumn.SetDataTypeProperties(DataType.DT_I8, 0, 0, 0, 0)
            Else
                currentValueColumn.SetDataTypeProperties(DataType.DT_I4, 0, 0, 0, 0)
            End If

        End Sub

        ''' <summary>
        ''' Column 0 takes the key column name and column 1 the current-value name; an empty name
        ''' leaves the column's existing name. Every column is switched between DT_I4 and DT_I8 to
        ''' match _keyBasedOnInt8.
        ''' </summary>
        Private Sub UpdateOutputColumns()

            Dim index As Integer

            For Each col As IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection

                If index = 0 AndAlso Not String.IsNullOrEmpty(_keyColumnName) Then
                    col.Name = _keyColumnName
                ElseIf index = 1 AndAlso Not String.IsNullOrEmpty(_keyCurrentValueColumnName) Then
                    col.Name = _keyCurrentValueColumnName
                End If

                index += 1

                If _keyBasedOnInt8 Then
                    If col.DataType = DataType.DT_I4 Then
                        col.SetDataTypeProperties(DataType.DT_I8, 0, 0, 0, 0)
                    End If
                ElseIf col.DataType = DataType.DT_I8 Then
                    col.SetDataTypeProperties(DataType.DT_I4, 0, 0, 0, 0)
                End If

            Next

        End Sub

        Private Sub AddKeyProperties()

            ' The key properties and their defaults: column name SK_COLUMN, increment 1 and seed
            ' 1, with both values read as literal text rather than as variable names.
            Dim keyColumnNameProp As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "KeyColumnName", String.Empty, "SK_COLUMN", "", True)
            SharedMethods.CreateCustomProperty(ComponentMetaData, "KeyIncrement", String.Empty, "1", "", True)
            Dim keyIncrementSourceProp As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "KeyIncrementSource", String.Empty, "Text", "", True)
            Dim keySeedProp As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "KeySeed", String.Empty, "1", "", True)
            Dim keySeedSourceProp As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "KeySeedSource", String.Empty, "Text", "", True)

        End Sub

        Private Sub AddCustomProperties()
            ' Properties from version 1 come first, then those added in version 2, which
            ' PerformUpgrade also adds to older packages.
            AddKeyProperties()
            AddMissingCustomProperties()
        End Sub

#End Region

#Region "Upgrade Methods"

        ''' <summary>
        ''' Metadata saved below version 2 gets the later properties added, and then the stored
        ''' version is raised so the upgrade does not run again.
        ''' </summary>
        Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)

            ' Get the most recent version
            Dim newComponentVersion As Integer = GetComponentVersion()

            If ComponentMetaData.Version < newComponentVersion Then

                If ComponentMetaData.Version < 2 Then

                    AddMissingCustomProperties()

                End If

                ' Once we have upgraded all of the inputs/outputs and properties we will update the stored version
                ComponentMetaData.Version = newComponentVersion
            End If

        End Sub

#Region "Adding Custom Properties for Backward Compatibility of Versioning"

        Private Sub AddMissingCustomProperties()

            ' The storage table defaults to SSISOpsSurrogateKey. Its CurrentValue and
            ' RowIdentifier columns are the ones the run-time SQL reads and writes.
            Dim storageTableNameProp As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "StorageTableName", String.Empty, "SSISOpsSurrogateKey", "", True)
            ' Each new component gets a fresh GUID as its row identifier, so components keep
            ' separate counter rows unless the user gives several the same value.
            Dim rowIdentifierProp As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "RowIdentifier", String.Empty, Guid.NewGuid().ToString(), "", True)
            ' The default maximum is Integer.MaxValue, which keeps the key columns at DT_I4 until
            ' the user raises it.
            Dim maxValueProp As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "MaxValue", "The max surrogate key value", Integer.MaxValue, "", True)
            Dim cycleValueProp As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "CycleValue", "Set to true if the key value should be reset to the seed  value when the max value is reached. Set to false if the surrogate key transform should fail when the max value is reached.", False, "", True)
            Dim cycleStartValueProp As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "CycleStartValue", "When Cycle option is checked then counter is reset back to this value as start value.", 0, "", True)
            Dim resetSeedValueAfterRunProp As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "ResetSeedValueAfterRun", "Reset the surrogate key value to the seed value after each run", False, "", True)
            Dim useCurrentValueOutputProp As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "UseCurrentValueOutput", "Set this to include the 'current value' output", False, "", True)
            Dim isSharedProp As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "IsShared", "Check this option if you want to generate unique counter across multiple SurrogateKey Transforms. Make sure they all have same RowIdentifier and IsShared option is checked.", False, "", True)
            ' A default of 0 is turned into a block size of 1000 by PreExecute.
            Dim numberOfCachedValuesProp As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(ComponentMetaData, "NumberOfCachedValues", "", Convert.ToInt64(0), "", True)
            ' The enum's type converter lets the property grid show the execution modes by name.
            SharedMethods.CreateCustomProperty(ComponentMetaData, "ExecutionMode", String.Empty, Enums.SurrogateKeyExecutionMode.ResetCounter, "", True).TypeConverter = GetType(Enums.SurrogateKeyExecutionMode).AssemblyQualifiedName

        End Sub

#End Region

#End Region

#Region "Run Time"

        Public Overrides Sub PreExecute()

            'Theses are the column lineage Ids in the DataFlow.
            'The BufferManager functions need these Ids to retrieve the positional index of the column
            'Recall that this positional Index may differ per execution because of changes to the DataFlow.

            'When in debug mode, output row counts to output window
            If ComponentMetaData.Name.EndsWith("--DEBUG") Then
                ' Debug mode is switched on by a component name ending in "--DEBUG".
                _debugMode = True
            End If

            Dim prop As IDTSCustomProperty100

            prop = SharedMethods.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "IsShared")
            If prop IsNot Nothing Then
                If prop.Value IsNot Nothing Then
                    _IsShared = Convert.ToBoolean(prop.Value)
                End If
            End If

            prop = SharedMethods.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "NumberOfCachedValues")
            If prop IsNot Nothing Then
                If prop.Value IsNot Nothing Then
                    ' The value is converted to Int32 before being stored in the Int64 field, so
                    ' block sizes above Int32.MaxValue fail here.
                    _NumberOfCachedValues = Convert.ToInt32(prop.Value)
                End If
            End If

            If _NumberOfCachedValues <= 0 Then
                ' Example: a stored 0 gives blocks of 1000 keys, which is 2000 counter units with
                ' an increment of 2.
                _NumberOfCachedValues = 1000 'Negative, 0, and empty results in just defaultting to 1000
            End If

            Dim keySeedSource As String = String.Empty
            Dim keySeedSourceVariableName As String = String.Empty

            Dim keySeedSourceprop As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("KeySeedSource")
            If keySeedSourceprop IsNot Nothing Then
                If keySeedSourceprop.Value IsNot Nothing Then
                    keySeedSource = keySeedSourceprop.Value.ToString
                End If
            End If

            Dim incrementSource As String = String.Empty
            Dim incrementSourceVariableName As String = String.Empty

            Dim incrementSourceProp As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("KeyIncrementSource")
            If incrementSourceProp IsNot Nothing Then
                If incrementSourceProp.Value IsNot Nothing Then
                    incrementSource = incrementSourceProp.Value.ToString
                End If
            End If

            Dim incrementProp As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("KeyIncrement")
            If incrementProp IsNot Nothing Then
                If incrementProp.Value IsNot Nothing Then
                    incrementSourceVariableName = incrementProp.Value.ToString
                End If
            End If

            Dim keyMaxValue As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("MaxValue")
            If keyMaxValue IsNot Nothing Then
                If keyMaxValue.Value IsNot Nothing Then
                    _maxValue = Convert.ToInt64(keyMaxValue.Value)
                End If
            End If

            Dim CycleValueProp As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("CycleValue")
            If CycleValueProp IsNot Nothing Then
                If CycleValueProp.Value IsNot Nothing Then
                    _cycleValue = Convert.ToBoolean(CycleValueProp.Value)
                End If
            End If

            prop = SharedMethods.GetCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "CycleStartValue")
            If prop IsNot Nothing Then
                If prop.Value IsNot Nothing Then
                    _resetCounterStartValue = Convert.ToInt64(prop.Value)
                End If
            End If


            Dim resetSeedValueAfterRunProp As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("ResetSeedValueAfterRun")
            If resetSeedValueAfterRunProp IsNot Nothing Then
                If resetSeedValueAfterRunProp.Value IsNot Nothing Then
                    _resetSeedValueAfterRun = Convert.ToBoolean(resetSeedValueAfterRunProp.Value)
                End If
            End If

            ' variable as increment
            If incrementSource = "Variable" Then
                ' With the "Variable" source, KeyIncrement holds a variable name and the increment
                ' is that variable's value. Otherwise the property text itself is parsed as an
                ' Int32, so non-numeric text throws here.
                _increment = Convert.ToInt32(GetVariable(incrementSourceVariableName).Value)
            Else
                _increment = Convert.ToInt32(incrementSourceVariableName)
            End If

            ' Check if the key is using a variable
            Dim keySeedProp As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("KeySeed")
            If keySeedProp IsNot Nothing Then
                If keySeedProp.Value IsNot Nothing Then
                    keySeedSourceVariableName = keySeedProp.Value.ToString
                End If
            End If

            ' variable as key seed
            If keySeedSource = "Variable" Then
                ' Seed resolution follows the same rule as the increment: a variable's value when
                ' the source is "Variable", otherwise the KeySeed property value.
                _storedKeyValue = Convert.ToInt64(GetVariable(keySeedSourceVariableName).Value)
            Else
                _storedKeyValue = Convert.ToInt64(keySeedProp.Value)
            End If

            ' The seed is the starting key unless AcquireStoredValue below finds a stored counter
            ' row and replaces it.
            _nextAvailableID = _storedKeyValue

            Dim executionModeProp As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("ExecutionMode")

            If executionModeProp IsNot Nothing Then
                If executionModeProp.Value IsNot Nothing Then

                    ' Assigning the mode also sets the backing field that later reads of
                    ' CurrentExecutionMode return.
                    CurrentExecutionMode = CType(executionModeProp.Value, Enums.SurrogateKeyExecutionMode)

                    If CurrentExecutionMode = Enums.SurrogateKeyExecutionMode.SaveCounterToDatabase Then
                        Dim tableNameProp As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("StorageTableName")
                        Dim rowIdentifierProp As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("RowIdentifier")

                        If tableNameProp IsNot Nothing Then
                            If tableNameProp.Value IsNot Nothing Then
                                _storageTable = tableNameProp.Value.ToString
                                _rowIdentifier = rowIdentifierProp.Value.ToString

                                ' Needs _storageTable and _rowIdentifier set first, because
                                ' AcquireStoredValue builds its SQL from them. It also sets
                                ' _NHighestValue when it creates a shared counter row.
                                AcquireStoredValue()
                            End If
                        End If
                    Else
                        _nextAvailableID = _storedKeyValue
                    End If
                End If
            End If

            Dim colInfo As IDTSOutputColumn100
            colInfo = ComponentMetaData.OutputCollection(0).OutputColumnCollection(0)
            ' Buffer positions can differ between executions, so the column indexes are looked up
            ' from lineage IDs on every run rather than saved.
            _keycolumnInt = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection(0).Buffer, colInfo.LineageID)

            If ComponentMetaData.OutputCollection(0).OutputColumnCollection.Count > 1 Then
                ' Only when the current-value column exists; otherwise
                ' _cachedNextValueOutputColumn stays -1.
                _cachedNextValueOutputColumn = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection(0).Buffer, ComponentMetaData.OutputCollection(0).OutputColumnCollection(1).LineageID)
            End If

        End Sub

        ''' <summary>
        ''' DbConnection does not override ToString, so this tests the connection's type name. For
        ''' example, OleDbConnection yields a name containing "OLEDB", which selects positional ?
        ''' parameter markers in the SQL.
        ''' </summary>
        Private Function IsOLeDb(ByVal connection As DbConnection) As Boolean

            Return (connection.ToString.ToUpper.Contains("OLEDB"))

        End Function

        ''' <summary>
        ''' Loads the stored counter for _rowIdentifier, or creates the row on a first run. It
        ''' acquires the connection if needed, opens it, and closes it in the Finally block.
        ''' </summary>
        Private Sub AcquireStoredValue()

            Dim _query As String

            If _connection Is Nothing Then
                AcquireConnections(_transaction)
            End If

            If (IsOLeDb(_connection)) Then
                ' OLE DB commands take positional ? markers, while the other provider path uses
                ' the named @RowIdentifier parameter.
                _query = "select CurrentValue from " & SharedMethods.FixTableName(_storageTable) & " where RowIdentifier = ?"
            Else
                _query = "select CurrentValue from " & SharedMethods.FixTableName(_storageTable) & " where RowIdentifier = @RowIdentifier"
            End If

            Dim cmd As DbCommand = SharedMethods.GetCommand(GetConnectionManager("StorageConnectionName"), _query, _connection, Nothing)

            Dim replaceParam As DbParameter = cmd.CreateParameter()
            replaceParam.ParameterName = "@RowIdentifier"
            replaceParam.DbType = DbType.String
            replaceParam.Size = 50
            replaceParam.Value = _rowIdentifier
            cmd.Parameters.Add(replaceParam)

            If _connection.State = ConnectionState.Closed Then
                _connection.Open()
            End If

            Dim reader As DbDataReader = Nothing
            Try
                reader = cmd.ExecuteReader()
                Dim IsEmpty As Boolean = True
                If (reader IsNot Nothing) Then
                    If reader.Read Then

                        ' A stored counter replaces the seed. In shared mode _NHighestValue stays
                        ' 0, which makes the first ProcessCachedValue call reserve a fresh block.
                        _nextAvailableID = Convert.ToInt64(reader("CurrentValue"))

                        IsEmpty = False
                    End If
                    reader.Close()
                End If

                Dim NHighestValueID As Long

                ' First run for this identifier: a row is inserted. For a shared counter its
                ' CurrentValue is the end of this component's first block; for example, seed 1,
                ' increment 1 and 1000 cached values insert 1001 and leave keys 1 to 1001 to this
                ' component.
                If IsEmpty Then

                    ' If count is 0 then this is the first run

                    If _IsShared Then
                        ' Calculate the next NHighestValue only if this is shared counter

                        _NHighestValue = _storedKeyValue + _NumberOfCachedValues * _increment

                        ' Outside shared mode NHighestValueID keeps its default 0, so the row is
                        ' inserted with CurrentValue 0; the per-buffer update in ProcessInput then
                        ' writes the real counter.
                        NHighestValueID = _NHighestValue

                    End If

                    Dim keyQuery As String = String.Empty

                    If (IsOLeDb(_connection)) Then
                        ' The counter value is concatenated into the SQL text, and only the row
                        ' identifier is passed as a parameter.
                        keyQuery = String.Format("insert into {0}(CurrentValue, RowIdentifier) values(" & NHighestValueID & ",?)",
                                                 SharedMethods.FixTableName(_storageTable))
                    Else
                        keyQuery = String.Format("insert into {0}(CurrentValue, RowIdentifier) values(" & NHighestValueID & ",@RowIdentifier)",
                                                 SharedMethods.FixTableName(_storageTable))
                    End If
                    Dim keyCmd As DbCommand = SharedMethods.GetCommand(GetConnectionManager("StorageConnectionName"), keyQuery, _connection, Nothing)

                    replaceParam = keyCmd.CreateParameter()
                    replaceParam.ParameterName = "@RowIdentifier"
                    replaceParam.DbType = DbType.String
                    replaceParam.Size = 50
                    replaceParam.Value = _rowIdentifier
                    keyCmd.Parameters.Add(replaceParam)

                    Dim resultKey As Integer = keyCmd.ExecuteNonQuery()
                    ' Keying starts at the seed regardless of the value just inserted.
                    _nextAvailableID = _storedKeyValue

                End If
            Finally
                If reader IsNot Nothing Then
                    reader.Close()
                End If
                ' The connection is closed after this read or insert, also when either fails;
                ' UpdateCurrentIncrementValue opens it again when needed.
                _connection.Close()
            End Try

        End Sub

        ''' <summary>
        ''' Stamps each row of the buffer with _nextAvailableID and advances it. In database mode it
        ''' first reserves or records this buffer's range of keys in the storage table, and it
        ''' enforces MaxValue per row.
        ''' </summary>
        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)

            Try

                'In the save counter to database prepare the counter values first
                If CurrentExecutionMode = Enums.SurrogateKeyExecutionMode.SaveCounterToDatabase Then

                    ' do this per buffer
                    If (buffer.RowCount > 0) Then

                        If _IsShared Then

                            Dim sucess As Boolean = ProcessCachedValue()

                        Else

                            ' Writes the counter value this buffer will end at before any row is
                            ' keyed. For example, next key 100, increment 1 and 50 rows store 150,
                            ' while the rows get 100 to 149.
                            UpdateCurrentIncrementValue(_nextAvailableID + (_increment * buffer.RowCount), 0)

                        End If

                    End If

                End If
                ' Catches a counter that is already past the maximum before the first row, for
                ' example after the stored value was loaded.
                CheckForMaxValue()

                Do While (buffer.NextRow())

                    'For the save counter to database use the cached value for the nextAvailableID
                    If CurrentExecutionMode = Enums.SurrogateKeyExecutionMode.SaveCounterToDatabase Then

                        If _IsShared Then

                            ' Checked before every row so a new block is reserved once the current
                            ' one is used up.
                            ProcessCachedValue()

                        End If

                    End If

                    If _cycleOccurred Then
                        ' Rows reached after the limit get no key and are not directed to the
                        ' output.
                        Continue Do 'Do actually fail as soon as possible. Even though the error only gets thrown at end of process
                    End If

                    buffer(_keycolumnInt) = _nextAvailableID

                    If _cachedNextValueOutputColumn > -1 Then

                        ' The second column holds the key the following row would get without a
                        ' wrap; for key 41 with increment 2 it holds 43.
                        buffer(_cachedNextValueOutputColumn) = _nextAvailableID + _increment

                    End If


                    ' direct row to get next available id by incrementing current id with step
                    buffer.DirectRow(ComponentMetaData.OutputCollection(0).ID)

                    ' Example: maximum 100, increment 1, and row key 100. Because 101 exceeds 100,
                    ' with cycling on the counter becomes -1 and the add below makes the next key
                    ' 0 (for a CycleStartValue of 0). With cycling off the flag is set and the
                    ' counter stops advancing.
                    If (_nextAvailableID + _increment) > _maxValue Then

                        If _cycleValue Then

                            ' Setting the counter to CycleStartValue minus the increment makes the
                            ' next key CycleStartValue, the same restart point CheckForMaxValue uses.
                            _nextAvailableID = _resetCounterStartValue - _increment

                        Else
                            _cycleOccurred = True

                        End If
                    End If

                    If _cycleOccurred Then
                        ' Make sure to throw the error if data has pushed past Max threshold. We have to do this for all rows in the buffer and then do the asynch action of cancelling.
                        ' Doing this asynchronously via FireError(ComponentError.CancelAsync,...) does not work.  Will cause unpredictable errors as the buffers continue to be moved through the pipeline
                    Else
                        _nextAvailableID += _increment

                    End If
                Loop


                ' The failure is raised only once the final buffer has been processed, so every
                ' buffer already received is worked through before the run fails.
                If _cycleOccurred And buffer.EndOfRowset Then

                    Throw New Exception((String.Format("Seed value reached the max value of {0} and the setting for 'Cycle Max Value' is set to false.", _maxValue)))

                End If

            Catch ex As Exception

                ' did not know how to get the specific failure row.
                ' row information has to be captured on the error buffer
                Throw New Exception("ProcessInput failed: " & ex.Message)

            End Try

        End Sub

        ''' <summary>
        ''' Handles a counter that is already past the maximum, either by restarting at
        ''' CycleStartValue when cycling is on or by setting the flag that makes ProcessInput skip
        ''' rows and fail.
        ''' </summary>
        Private Sub CheckForMaxValue()

            If _nextAvailableID > _maxValue Then

                _cycleOccurred = True

                If _cycleValue Then

                    ' A wrap found at the start of a buffer restarts at CycleStartValue, as the
                    ' in-row wrap does.
                    _nextAvailableID = _resetCounterStartValue
                    _cycleOccurred = False

                End If

            End If

        End Sub

        ''' <summary>
        ''' Adjust the current buffer id or grab new one if needed
        ''' </summary>
        Public Function ProcessCachedValue() As Boolean

            'If this is the first bufferCount or if we because the cachedValue+HowmanywewillNeed>MaxValue then go the database and get the next cached value, else just use the cached value in some incremental manner

            'Just incase cachedNextValue plus HowmanywewillNeed is less than the highest count from a previous buffer.
            'In that case it is time to get a new cache
            If ((_nextAvailableID + _increment) > _NHighestValue) OrElse (_NHighestValue = 0) Then

                ' Reserves a new block of _increment times _NumberOfCachedValues counter units.
                ' UpdateCurrentIncrementValue moves _nextAvailableID and _NHighestValue to the new
                ' block, and CheckForMaxValue then checks the new start against the maximum.
                UpdateCurrentIncrementValue(_nextAvailableID, _increment * _NumberOfCachedValues)
                CheckForMaxValue()
                Return True
            Else

                ' The current block still covers the next key, so no database call is made.
                Return False

            End If

        End Function

        Public Overrides Sub PostExecute()
            ' Persists the counter so the next run continues from it; this happens only in
            ' database mode.
            MyBase.PostExecute()

            ' Update the current identifier value.

            If CurrentExecutionMode = Enums.SurrogateKeyExecutionMode.SaveCounterToDatabase Then
                If _resetSeedValueAfterRun Then

                    ' Writing the seed back makes the next run start again from the seed.
                    UpdateCurrentIncrementValue(_storedKeyValue, 0)

                Else
                    ' In shared mode this goes through the guarded update, which writes only if
                    ' the stored value still equals this component's block end or is lower than
                    ' the new value.
                    UpdateCurrentIncrementValue(_nextAvailableID, 0)

                End If

            End If

        End Sub


        ''' <summary>
        ''' The first argument is the counter value to store. A positive block size in shared mode
        ''' instead adds that block to the stored value and reads back the result, which moves this
        ''' component to the new block. Every path closes the connection in Finally.
        ''' </summary>
        Private Sub UpdateCurrentIncrementValue(ByVal increment As Int64, ByVal LocalVarNumberOfCachedValues As Int64)

            Try

                Dim _query As String = SharedMethods.FixTableName(_storageTable)
                If _IsShared Then

                    If LocalVarNumberOfCachedValues > 0 Then
                        If (IsOLeDb(_connection)) Then
                            ' Shared block fetch. The update adds the block size first and the
                            ' select then returns the new CurrentValue, so the start of the block
                            ' this component gets is that value minus the block size. The row
                            ' identifier is inlined with quotes doubled, and the two ? markers
                            ' take the block size, then the row identifier.
                            _query = String.Format("update {0} set CurrentValue = CurrentValue + ? where RowIdentifier = ? " & vbCrLf & "select CurrentValue from {0} where RowIdentifier = '{1}' ",
                                                   _query, _rowIdentifier.Replace("'", "''")) ' ? is param marker 
                        Else
                            _query = String.Format("update {0} set CurrentValue = CurrentValue + @CurrentValue where RowIdentifier = @RowIdentifier " & vbCrLf & "select CurrentValue from {0} where RowIdentifier = '{1}' ",
                                                   _query, _rowIdentifier.Replace("'", "''"))
                        End If
                    Else
                        ' Shared write-back without a block: the update applies only when the
                        ' stored value still equals _NHighestValue (no other component reserved
                        ' beyond this one) or is lower than the new value, so a larger counter
                        ' written by another component is not lowered.
                        If (IsOLeDb(_connection)) Then
                            _query = String.Format("update {0} set CurrentValue = ? where RowIdentifier = ? and (CurrentValue=" & _NHighestValue & " or " & increment & " > CurrentValue)",
                                                   SharedMethods.FixTableName(_storageTable)) ' ? markers represent parameters
                        Else
                            _query = String.Format("update {0} set CurrentValue = @CurrentValue where RowIdentifier = @RowIdentifier and (CurrentValue=" & _NHighestValue & " or " & increment & " > CurrentValue)",
                                                   SharedMethods.FixTableName(_storageTable))
                        End If
                    End If
                Else
                    ' Non-shared mode simply overwrites the stored counter for this row
                    ' identifier.
                    If (IsOLeDb(_connection)) Then
                        _query = String.Format("update {0} set CurrentValue = ? where RowIdentifier = ?",
                                               SharedMethods.FixTableName(_storageTable)) ' ? markers represent parameters
                    Else
                        _query = String.Format("update {0} set CurrentValue = @CurrentValue where RowIdentifier = @RowIdentifier",
                                               SharedMethods.FixTableName(_storageTable))
                    End If
                End If

                Dim cmd As DbCommand = SharedMethods.GetCommand(GetConnectionManager("StorageConnectionName"), _query, _connection, Nothing)

                Dim replaceParam As DbParameter = cmd.CreateParameter()
                replaceParam.ParameterName = "@RowIdentifier"
                replaceParam.DbType = DbType.String
                replaceParam.Size = 50
                replaceParam.Value = _rowIdentifier

                Dim currentValParam As DbParameter = cmd.CreateParameter()
                currentValParam.ParameterName = "@CurrentValue"
                ' Int64 so that counters and block sizes above Int32.MaxValue fit.
                currentValParam.DbType = DbType.Int64

                If _IsShared AndAlso LocalVarNumberOfCachedValues > 0 Then

                    ' In a block fetch the parameter carries the block size to add; in all other
                    ' calls it carries the counter value to store.
                    currentValParam.Value = LocalVarNumberOfCachedValues

                Else

                    currentValParam.Value = increment

                End If

                ' The value parameter is added before the row identifier, matching the order of
                ' the ? markers in the OLE DB statements.
                cmd.Parameters.Add(currentValParam)

                Dim TEventTypeParam As Integer = cmd.Parameters.Add(replaceParam)

                If _connection.State = ConnectionState.Closed Then
                    _connection.Open()
                End If

                If _IsShared AndAlso LocalVarNumberOfCachedValues > 0 Then

                    Dim newStorageValue As Long
                    ' The row read is the select's result, taken after the update in the same
                    ' batch and transaction.
                    Dim blockTransaction As DbTransaction = Nothing
                    If _transaction Is Nothing Then
                        blockTransaction = _connection.BeginTransaction()
                        cmd.Transaction = blockTransaction
                    End If
                    Dim adapter As DbDataReader = cmd.ExecuteReader()

                    If (adapter IsNot Nothing) Then
                        If (adapter.Read) Then ' Should always Read

                            ' The new block starts where the previous stored value ended. For
                            ' example, a block of 1000 and a returned 3001 give a start of 2001
                            ' and a new _NHighestValue of 3001.
                            newStorageValue = Convert.ToInt64(adapter("CurrentValue")) - LocalVarNumberOfCachedValues

                            ' The block is adopted only if it starts above this component's
                            ' current block end.
                            If newStorageValue > _NHighestValue Then

                                _nextAvailableID = newStorageValue

                                _NHighestValue = newStorageValue + LocalVarNumberOfCachedValues

                            End If

                        End If

                        adapter.Close()
                    End If
                    If blockTransaction IsNot Nothing Then
                        blockTransaction.Commit()
                    End If

                Else

                    Dim retVal As Integer = cmd.ExecuteNonQuery()

                End If

            Catch ex As Exception
                ' Any database failure is rethrown as a pipeline exception carrying the original
                ' message.
                Throw New PipelineComponentHResultException("UpdateCurrentIncrementValue (PostExecute) failed: " & ex.Message, -1)
            Finally

                'Close the DB connection so other users can use it.
                _connection.Close()

            End Try

        End Sub


        ''' <summary>
        ''' Stores the transaction for later use. In database mode it takes the first runtime
        ''' connection's manager and gets a connection from it, enlisting in the transaction when
        ''' one is supplied.
        ''' </summary>
        Public Overrides Sub AcquireConnections(ByVal transaction As Object)

            _transaction = transaction

            'Persisting Connections to Package Variables
            _connectionAcquired = Not (transaction Is Nothing)

            If CurrentExecutionMode = Enums.SurrogateKeyExecutionMode.SaveCounterToDatabase Then
                Dim connectionManager As Microsoft.SqlServer.Dts.Runtime.ConnectionManager = GetConnectionManager(0)
                Me._connection = GetConnectionFromConnectionManager(transaction, connectionManager, False)
            End If

        End Sub

#End Region

#End Region

    End Class
End Namespace
