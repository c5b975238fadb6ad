' Adds a running numeric key to the rows of an SSIS data flow through a synchronous transform,
' optionally with a second column holding the key plus one increment. Design-time methods build
' one input, one output and the custom properties, and Validate and ReinitializeMetaData keep the
' output columns' names, count and integer width in step with those properties. At run time
' PreExecute reads the seed, increment, ceiling and cycling settings into fields. In database mode
' it also loads or creates the stored counter row for this component's row identifier, through the
' connection that AcquireConnections obtains. ProcessInput then stamps keys row by row, first
' reserving numbers in the storage table, either per buffer or in cached blocks when several
' transforms share one counter, and PostExecute writes the final counter back.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports System.Diagnostics
Imports GarbeNix
Imports ZENMEFEN.TaskFactory.SurrogateKeyTransform
Imports GarbeNix.TaskFactory

Imports System.Data.Common

Imports System.Collections


Namespace SurrogateKeyTransform
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
<DtsPipelineComponent(DisplayName:="TF Surrogate Key Transform", Description:="The surrogate key transform adds a unique identifier to your source.", _
IconResource:="ZENMEFEN.TaskFactory.SurrogateKey.ico", CurrentVersion:=2, UITypeName:="ZENMEFEN.TaskFactory.SurrogateKeyTransform.UI.SurrogateKeyTransformUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", ComponentType:=ComponentType.Transform)> _
Public Class SurrogateKeyTransform
    Inherits BasePipelineComponent

    Private mDebugMode As Boolean
    Private mColumns As System.Collections.ArrayList
    Private mSeed As Long
    Private mIncrement As Integer
    ''' <summary>
    ''' Next key to write. It starts at the seed or the stored counter, moves by mIncrement per row,
    ''' and wraps to mCycleStartValue when cycling is on.
    ''' </summary>
    Private mCurrentValue As Long
    ''' <summary>
    ''' Buffer positions of the key column and the current-value column, resolved in PreExecute. A
    ''' value of -1 means the output has no current-value column, so ProcessInput skips it.
    ''' </summary>
    Private mKeyBufferIndex As Integer
    Private mCurrentValueBufferIndex As Integer = -1
    ''' <summary>
    ''' When True, several transforms with the same RowIdentifier draw keys from one stored row, in
    ''' blocks of mNumbeOfCachedValues.
    ''' </summary>
    Private mIsShared As Boolean
    ''' <summary>
    ''' Block size for shared mode. PreExecute replaces zero or negative values with 1000.
    ''' </summary>
    Private mNumbeOfCachedValues As Long
    Private mConn As DbConnection
    ''' <summary>
    ''' True when AcquireConnections received a package transaction. UpdateCurrentIncrementValue
    ''' then opens no local transaction of its own.
    ''' </summary>
    Private mIsPackageUsingTransaction As Boolean
    Private _ExecutionMode As Enums.SurrogateKeyExecutionMode = Enums.SurrogateKeyExecutionMode.ResetCounter
    Private mRowIdentifier As String = String.Empty
    Private mTableName As String = String.Empty

    ''' <summary>
    ''' Chooses DT_I8 over DT_I4 for the output columns. ReinitializeMetaData sets it when MaxValue
    ''' exceeds Int32.MaxValue.
    ''' </summary>
    Private mSupportLargeCounter As Boolean
    Private mAddCurrentValColumn As Boolean

    Private mColumnName As String = "SK_COLUMN"
    Private mCurrentColumnName As String = "CURRVAL"
    ''' <summary>
    ''' Key ceiling, read from MaxValue during validation, reinitialization and PreExecute.
    ''' </summary>
    Private mMaxValue As Long = 0
    Private mCycleValue As Boolean = True
    Private mCycleStartValue As Long = 0
    Private mResetValue As Boolean = False
    ''' <summary>
    ''' Set once no more keys may be issued and cycling is off. Later rows are then left undirected,
    ''' and ProcessInput throws at the end of the rowset.
    ''' </summary>
    Private mMaxValueHit As Boolean = False
    ''' <summary>
    ''' Upper end of the key block this instance has reserved in shared mode. Zero means no block is
    ''' held yet, which makes ProcessCachedValue request one.
    ''' </summary>
    Private mMaxCachedValue As Long

    Private flagIsExecutionModeSet As Boolean
    ''' <summary>
    ''' The getter returns the cached mode only when the flag is set. Otherwise it rereads the
    ''' ExecutionMode custom property and caches the result in _ExecutionMode.
    ''' </summary>
    Private Property ExecutionMode() As Enums.SurrogateKeyExecutionMode
        Get
            If flagIsExecutionModeSet Then
                Return _ExecutionMode
            End If
            Dim prop As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("ExecutionMode")
            _ExecutionMode = CType(prop.Value, Enums.SurrogateKeyExecutionMode)
            Return _ExecutionMode
        End Get
        Set(ByVal value As Enums.SurrogateKeyExecutionMode)
            _ExecutionMode = value
        End Set
    End Property

    ''' <summary>
    ''' Creates the key column on the first output. Its width follows mSupportLargeCounter, so it is
    ''' DT_I4 unless ReinitializeMetaData has already set that flag on this instance.
    ''' </summary>
    Private Sub AddOutColumn_SKColumn()
        Dim col As IDTSOutputColumn100 = ComponentMetaData.OutputCollection(0).OutputColumnCollection.New()
        col.Name = mColumnName
        If mSupportLargeCounter Then
            col.SetDataTypeProperties(DataType.DT_I8, 0, 0, 0, 0)
        Else
            col.SetDataTypeProperties(DataType.DT_I4, 0, 0, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Creates the second output column. SetupOutColumnDataTypes and PreExecute find it by position
    ''' 1.
    ''' </summary>
    Private Sub AddOutColumn_CurrentValue()
        Dim col As IDTSOutputColumn100 = ComponentMetaData.OutputCollection(0).OutputColumnCollection.New()
        col.Name = mCurrentColumnName
        If mSupportLargeCounter Then
            col.SetDataTypeProperties(DataType.DT_I8, 0, 0, 0, 0)
        Else
            col.SetDataTypeProperties(DataType.DT_I4, 0, 0, 0, 0)
        End If
    End Sub

    ''' <summary>
    ''' Checks the properties in a fixed order and returns at the first failure. VS_NEEDSNEWMETADATA
    ''' is returned where ReinitializeMetaData can repair the layout: a missing or extra
    ''' current-value column, DT_I4 columns under a large MaxValue, or no runtime connection.
    ''' VS_ISBROKEN is returned where the user must supply a value.
    ''' </summary>
    Public Overrides Function Validate() As DTSValidationStatus
        Dim metaData As IDTSComponentMetaData100 = Me.ComponentMetaData
        Dim pbCancel As Boolean

        If metaData.AreInputColumnsValid = False Then
            Return DTSValidationStatus.VS_NEEDSNEWMETADATA
        End If

        Dim keyColumn As IDTSCustomProperty100 = metaData.CustomPropertyCollection("KeyColumnName")
        If DoesPropertyHaveValue(keyColumn) = False Then
            metaData.FireError(0, metaData.Name, "The output column name is missing.", "", 0, pbCancel)
            Return DTSValidationStatus.VS_ISBROKEN
        End If

        Dim increment As IDTSCustomProperty100 = metaData.CustomPropertyCollection("KeyIncrementSource")
        If DoesPropertyHaveValue(increment) = False Then
            metaData.FireError(0, metaData.Name, "The increment source is missing.", "", 0, pbCancel)
            Return DTSValidationStatus.VS_ISBROKEN
        End If

        Dim keyIncrement As IDTSCustomProperty100 = metaData.CustomPropertyCollection("KeyIncrement")
        If DoesPropertyHaveValue(keyIncrement) = False Then
            metaData.FireError(0, metaData.Name, "The increment value is missing.", "", 0, pbCancel)
            Return DTSValidationStatus.VS_ISBROKEN
        ElseIf Convert.ToBoolean(metaData.CustomPropertyCollection("UseCurrentValueOutput").Value) Then
            If metaData.OutputCollection(0).OutputColumnCollection.Count < 2 Then
                metaData.FireError(0, metaData.Name, "CurrentValue column is missing.", "", 0, pbCancel)
                Return DTSValidationStatus.VS_NEEDSNEWMETADATA
            End If
        ElseIf metaData.OutputCollection(0).OutputColumnCollection.Count = 2 Then
            Return DTSValidationStatus.VS_NEEDSNEWMETADATA
        End If

        Dim maxValue As IDTSCustomProperty100 = metaData.CustomPropertyCollection("MaxValue")
        If maxValue IsNot Nothing AndAlso maxValue.Value IsNot Nothing Then
            ' This also stores the ceiling in mMaxValue on this instance, so the checks below use
            ' the property value.
            mMaxValue = Convert.ToInt64(maxValue.Value)
        End If

        If mMaxValue < 0 Then
            metaData.FireError(0, metaData.Name, "The max value cannot be negative.", "", 0, pbCancel)
            Return DTSValidationStatus.VS_ISBROKEN
        End If

        ' Any DT_I4 output column is rejected when MaxValue exceeds Int32.MaxValue, for example
        ' MaxValue 3000000000. SetupOutColumnDataTypes widens such a column during
        ' reinitialization.
        For Each oc As IDTSOutputColumn100 In metaData.OutputCollection(0).OutputColumnCollection
            If mMaxValue > Int32.MaxValue Then '> 2147483647
                If oc.DataType = DataType.DT_I4 Then
                    'max should be int64
                    metaData.FireError(0, metaData.Name, "Expecting DT_I8 datatype but DT_I4 was used.", "", 0, pbCancel)
                    Return DTSValidationStatus.VS_NEEDSNEWMETADATA
                End If
            End If
        Next

        Dim execModeCustomProp As IDTSCustomProperty100 = metaData.CustomPropertyCollection("ExecutionMode")
        If DoesPropertyHaveValue(execModeCustomProp) = False Then
            metaData.FireError(0, metaData.Name, "Please select the execution mode (reset or stored in db).", "", 0, pbCancel)
            Return DTSValidationStatus.VS_ISBROKEN
        End If

        ' Reset mode needs a seed and its source. Any other mode keeps the counter in a table, so
        ' it needs the StorageConnectionName connection, a table name and a row identifier.
        If CInt(execModeCustomProp.Value) = Enums.SurrogateKeyExecutionMode.ResetCounter Then
            Dim seed As IDTSCustomProperty100 = metaData.CustomPropertyCollection("KeySeed")
            If DoesPropertyHaveValue(seed) = False Then
                metaData.FireError(0, metaData.Name, "The key value is missing.", "", 0, pbCancel)
                Return DTSValidationStatus.VS_ISBROKEN
            Else
                Dim keySeedSource As IDTSCustomProperty100 = metaData.CustomPropertyCollection("KeySeedSource")
                If DoesPropertyHaveValue(keySeedSource) = False Then
                    metaData.FireError(0, metaData.Name, "The key source is missing.", "", 0, pbCancel)
                    Return DTSValidationStatus.VS_ISBROKEN
                End If
            End If
        Else
            If metaData.RuntimeConnectionCollection.Count = 0 Then
                metaData.FireError(0, metaData.Name, "A connection manager has not been selected to store the key.", "", 0, pbCancel)
                Return DTSValidationStatus.VS_NEEDSNEWMETADATA
            Else
                'if the connection manager is selected and one is no longer present validate will be triggered because the UI is closed and then reopened
                If metaData.RuntimeConnectionCollection.Item("StorageConnectionName") Is Nothing Then
                    metaData.FireError(0, metaData.Name, "A connection manager has not been selected to store the key.", "", 0, pbCancel)
                    Return DTSValidationStatus.VS_ISBROKEN
                End If

                Dim prop As IDTSCustomProperty100 = metaData.CustomPropertyCollection("StorageTableName")
                If DoesPropertyHaveValue(prop) = False Then
                    metaData.FireError(0, metaData.Name, "The store table is missing.", "", 0, pbCancel)
                    Return DTSValidationStatus.VS_ISBROKEN
                End If

                Dim rowIdentifierCustomProp As IDTSCustomProperty100 = metaData.CustomPropertyCollection("RowIdentifier")
                If DoesPropertyHaveValue(rowIdentifierCustomProp) = False Then
                    metaData.FireError(0, metaData.Name, "The row identifier is missing.", "", 0, pbCancel)
                    Return DTSValidationStatus.VS_ISBROKEN
                End If
            End If
        End If


        Return DTSValidationStatus.VS_ISVALID
    End Function 'Validate 

    ''' <summary>
    ''' Inputs and outputs are fixed at one each. Deleting or inserting either one raises an error
    ''' event and then throws with the same code.
    ''' </summary>
    Public Overrides Sub DeleteInput(ByVal inputID As Integer)
        Dim fail As Boolean
        Me.ErrorSupport.FireError(-1071611888, fail)
        Throw (New PipelineComponentHResultException(-1071611888))

    End Sub 'DeleteInput 

    Public Overrides Sub DeleteOutput(ByVal outputID As Integer)
        Dim fail As Boolean
        Me.ErrorSupport.FireError(-1071611887, fail)
        Throw (New PipelineComponentHResultException(-1071611887))

    End Sub

    'called when we choose to add a new input to the transform.  not used since
    'we are synchronous on a single input
    Public Overrides Function InsertInput(ByVal insertPlacement As DTSInsertPlacement, ByVal inputID As Integer) As IDTSInput100
        Dim fail As Boolean
        Me.ErrorSupport.FireError(-1071611890, fail)
        Throw (New PipelineComponentHResultException(-1071611890))

    End Function 'InsertInput 

    'called when we choose to add a new output.  we are synchronous on a single
    'input and do not add any outputs, so don't support it.  tell the designer
    'this is not allowed
    Public Overrides Function InsertOutput(ByVal insertPlacement As DTSInsertPlacement, ByVal outputID As Integer) As IDTSOutput100
        Dim fail As Boolean
        Me.ErrorSupport.FireError(-1071611889, fail)
        Throw (New PipelineComponentHResultException(-1071611889))

    End Function 'InsertOutput 

    ''' <summary>
    ''' Attaching an upstream path rebuilds the metadata, so the output columns and runtime
    ''' connection match the current properties.
    ''' </summary>
    Public Overrides Sub OnInputPathAttached(ByVal inputID As Integer)
        ReinitializeMetaData()
    End Sub


    'the main method where we define the number of inputs/outputs we will support,
    'register which existing methods will be executing, and populate the base
    'level meta data information
    Public Overrides Sub ProvideComponentProperties()
        ' Starts from an empty component, so repeated calls do not duplicate inputs, outputs or
        ' properties.
        MyBase.RemoveAllInputsOutputsAndCustomProperties()
        'tell the pipeline we will be using disposition rules when
        'we send rows out of the component
        ComponentMetaData.UsesDispositions = True
        'no runtime connections
        ComponentMetaData.RuntimeConnectionCollection.RemoveAll()
        'add actual input name
        Dim _input As IDTSInput100 = ComponentMetaData.InputCollection.[New]()
        _input.Name = "SurrogateKeyInput"
        _input.ErrorRowDisposition = DTSRowDisposition.RD_FailComponent

        'add actual output name
        Dim _output As IDTSOutput100 = ComponentMetaData.OutputCollection.[New]()
        _output.Name = "SurrogateKeyOutput"
        'make the output synchronous with the actual input
        _output.SynchronousInputID = _input.ID
        ' With a nonzero exclusion group, a row reaches this output only if ProcessInput directs
        ' it there. This is how rows are held back once the ceiling is hit without cycling.
        _output.ExclusionGroup = 1
        'add the output column we are adding the key values to
        AddOutColumn_SKColumn()
        'add the custom properties
        CreateCustomProperties()
        'initialize the meta data
        ComponentMetaData.Name = "TF Surrogate Key Transform"
        ComponentMetaData.Description = "The surrogate key transform adds a unique identifier to your source."
        ComponentMetaData.ContactInfo = "Surrogate Key Transform;Example Data Tools Ltd; Task Factory (c) 2009 - 2016 Example Data Tools Ltd; http://www.vendor.example;support@vendor.example"

        ' Stamps the current component version, which PerformUpgrade later compares against.
        SetComponentVersion()

    End Sub 'ProvideComponentProperties 

    ''' <summary>
    ''' Recomputes the output layout from the properties. It adds the storage connection slot in
    ''' database mode, picks the key width from MaxValue, adds or removes the current-value column,
    ''' then renames and retypes the columns.
    ''' </summary>
    Public Overrides Sub ReinitializeMetaData()
        Me.AlwaysUseAllVirtualInputColumns = False

        ' A single runtime connection is created and named StorageConnectionName, the name
        ' Validate and the database methods look up.
        If ExecutionMode = Enums.SurrogateKeyExecutionMode.SaveCounterToDatabase AndAlso Me.ComponentMetaData.RuntimeConnectionCollection.Count = 0 Then
            Dim runtimeConn As IDTSRuntimeConnection100 = Me.ComponentMetaData.RuntimeConnectionCollection.New()
            runtimeConn.Name = "StorageConnectionName"
            runtimeConn.Description = "Connection for the storage counter"
        End If

        Dim columnNameCustomProp As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("KeyColumnName")
        If columnNameCustomProp IsNot Nothing AndAlso columnNameCustomProp.Value IsNot Nothing Then
            mColumnName = Convert.ToString(columnNameCustomProp.Value)
        End If

        Dim maxValue As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("MaxValue")
        If maxValue IsNot Nothing AndAlso maxValue.Value IsNot Nothing Then
            mMaxValue = Convert.ToInt64(maxValue.Value)
        End If

        ' Example: MaxValue 2147483648 switches the columns to DT_I8.
        If mMaxValue > Int32.MaxValue Then
            mSupportLargeCounter = True
        End If

        If Convert.ToBoolean(ComponentMetaData.CustomPropertyCollection("UseCurrentValueOutput").Value) Then
            If ComponentMetaData.OutputCollection(0).OutputColumnCollection.Count < 2 Then
                'add the output column
                AddOutColumn_CurrentValue()
            End If
        Else
            Try
                ' The current-value column is taken to be at index 1, behind the key column. Any
                ' error while removing it is ignored.
                If ComponentMetaData.OutputCollection(0).OutputColumnCollection.Count > 1 Then
                    Dim currentValueColumn As IDTSOutputColumn100 = ComponentMetaData.OutputCollection(0).OutputColumnCollection(1)
                    ComponentMetaData.OutputCollection(0).OutputColumnCollection.RemoveObjectByID(currentValueColumn.ID)
                End If
            Catch
                'unknown error when trying to remove this column????
            End Try
        End If

        SetupOutColumnDataTypes()
        MyBase.ReinitializeMetaData()
    End Sub

    ''' <summary>
    ''' Walks the output columns by position. Index 0 gets the key name and index 1 the
    ''' current-value name, and every column is switched between DT_I4 and DT_I8 to match
    ''' mSupportLargeCounter.
    ''' </summary>
    Private Sub SetupOutColumnDataTypes()
        Dim i As Integer
        For Each oc As IDTSOutputColumn100 In ComponentMetaData.OutputCollection(0).OutputColumnCollection
            If i = 0 AndAlso Not String.IsNullOrEmpty(mColumnName) Then
                oc.Name = mColumnName
            ElseIf i = 1 AndAlso Not String.IsNullOrEmpty(mCurrentColumnName) Then
                oc.Name = mCurrentColumnName
            End If
            i += 1

            If mSupportLargeCounter Then
                If oc.DataType = DataType.DT_I4 Then
                    oc.SetDataTypeProperties(DataType.DT_I8, 0, 0, 0, 0)
                End If
            Else
                If (oc.DataType = DataType.DT_I8) Then
                    oc.SetDataTypeProperties(DataType.DT_I4, 0, 0, 0, 0)
                End If
            End If
        Next oc
    End Sub

    ''' <summary>
    ''' First property set: the key column name, plus the increment and seed, each with a source of
    ''' Text or Variable. Values are stored as strings and converted in PreExecute.
    ''' </summary>
    Private Sub CreateCustomProperties_V1()
        'key
        SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "KeyColumnName", String.Empty, "SK_COLUMN", "", True)
        'increment default to 1
        SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "KeyIncrement", String.Empty, "1", "", True)
        'increment source of Text (default) or Variable
        SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "KeyIncrementSource", String.Empty, "Text", "", True)
        SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "KeySeed", String.Empty, "1", "", True)
        'seed source of Text (default) or Variable
        SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "KeySeedSource", String.Empty, "Text", "", True)
    End Sub

    ''' <summary>
    ''' Second property set: database storage, ceiling and cycling, the current-value output,
    ''' sharing and block size, and the execution mode. RowIdentifier defaults to a fresh GUID, so
    ''' each new component gets its own counter row unless the user gives several components the
    ''' same identifier.
    ''' </summary>
    Private Sub CreateCustomProperties_V2()
        SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "StorageTableName", String.Empty, "SSISOpsSurrogateKey", "", True)

        SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "RowIdentifier", String.Empty, System.Guid.NewGuid().ToString(), "", True)

        SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "MaxValue", "The max surrogate key value", Int32.MaxValue, "", True)

        SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "CycleValue", "Set to true if the key value should be reset to the seed  value when the max value is reached. Set to false if the surrogate key transform should fail when the max value is reached.", _
         False, "", True)

        SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "CycleStartValue", _
                             "When Cycle option is checked then counter is reset back to this value as start value.", _
                             0, "", True)

        SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "ResetSeedValueAfterRun", "Reset the surrogate key value to the seed value after each run", False, "", True)

        SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "UseCurrentValueOutput", "Set this to include the 'current value' output", False, "", True)

        SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "IsShared", "Check this option if you want to generate unique counter across multiple SurrogateKey Transforms. Make sure they all have same RowIdentifier and IsShared option is checked.", False, "", True)

        SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "NumberOfCachedValues", "", Convert.ToInt64(0), "", True)

        Dim executionModeProperty As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "ExecutionMode", String.Empty, Enums.SurrogateKeyExecutionMode.ResetCounter, "", True)
        ' The type converter lets the designer show the mode by its enum names rather than as a
        ' number.
        executionModeProperty.TypeConverter = GetType(Enums.SurrogateKeyExecutionMode).AssemblyQualifiedName
    End Sub

    Private Sub CreateCustomProperties()
        CreateCustomProperties_V1()
        CreateCustomProperties_V2()
    End Sub

    ''' <summary>
    ''' Components saved below version 2 lack the second property set, so it is added before the
    ''' stored version is raised. A component already at the current version is left unchanged.
    ''' </summary>
    Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)

        Dim newComponentVersion As Integer = GetComponentVersion()
        If (ComponentMetaData.Version < newComponentVersion) Then
            If (ComponentMetaData.Version < 2) Then
                CreateCustomProperties_V2()
            End If
            ComponentMetaData.Version = newComponentVersion
        End If
    End Sub


    ''' <summary>
    ''' Reads every run-time setting into fields and resolves the seed and increment, either as
    ''' literal text or as the name of a package variable. It then loads the stored counter in
    ''' database mode and finds the buffer columns; ProcessInput depends on all of these.
    ''' </summary>
    Public Overrides Sub PreExecute()
        If Me.ComponentMetaData.Name.EndsWith("--DEBUG") Then
            mDebugMode = True
        End If

        Dim prop As IDTSCustomProperty100

        prop = SharedMethods.GetCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, "IsShared")
        If (prop IsNot Nothing AndAlso prop.Value IsNot Nothing) Then
            mIsShared = Convert.ToBoolean(prop.Value)
        End If

        prop = SharedMethods.GetCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, "NumberOfCachedValues")
        If (prop IsNot Nothing AndAlso prop.Value IsNot Nothing) Then
            ' Converted with Convert.ToInt32, so a block size outside the Int32 range fails here
            ' even though the property is created as Int64.
            mNumbeOfCachedValues = Convert.ToInt32(prop.Value)
        End If

        If mNumbeOfCachedValues <= 0 Then
            mNumbeOfCachedValues = 1000
        End If

        Dim seedSource As String = String.Empty
        Dim seed As String = String.Empty
        prop = Me.ComponentMetaData.CustomPropertyCollection("KeySeedSource")
        If prop IsNot Nothing AndAlso prop.Value IsNot Nothing Then
            seedSource = prop.Value.ToString()
        End If

        Dim incrementSource As String = String.Empty
        Dim increment As String = String.Empty
        prop = Me.ComponentMetaData.CustomPropertyCollection("KeyIncrementSource")
        If prop IsNot Nothing AndAlso prop.Value IsNot Nothing Then
            incrementSource = prop.Value.ToString()
        End If
        prop = Me.ComponentMetaData.CustomPropertyCollection("KeyIncrement")
        If prop IsNot Nothing AndAlso prop.Value IsNot Nothing Then
            increment = prop.Value.ToString()
        End If

        prop = Me.ComponentMetaData.CustomPropertyCollection("MaxValue")
        If prop IsNot Nothing AndAlso prop.Value IsNot Nothing Then
            mMaxValue = Convert.ToInt64(prop.Value)
        End If

        prop = Me.ComponentMetaData.CustomPropertyCollection("CycleValue")
        If prop IsNot Nothing AndAlso prop.Value IsNot Nothing Then
            mCycleValue = Convert.ToBoolean(prop.Value)
        End If

        prop = SharedMethods.GetCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, "CycleStartValue")
        If (prop IsNot Nothing AndAlso prop.Value IsNot Nothing) Then
            mCycleStartValue = Convert.ToInt64(prop.Value)
        End If

        prop = Me.ComponentMetaData.CustomPropertyCollection("ResetSeedValueAfterRun")
        If prop IsNot Nothing AndAlso prop.Value IsNot Nothing Then
            mResetValue = Convert.ToBoolean(prop.Value)
        End If

        ' With source Variable, the KeyIncrement text is a variable name and that variable's value
        ' is read. Otherwise the text itself must parse as an Int32.
        If incrementSource = "Variable" Then
            mIncrement = Convert.ToInt32(GetVariable(increment).Value)
        Else
            mIncrement = Convert.ToInt32(increment)
        End If

        prop = Me.ComponentMetaData.CustomPropertyCollection("KeySeed")
        If prop IsNot Nothing AndAlso prop.Value IsNot Nothing Then
            seed = prop.Value.ToString()
        End If

        ' Here prop still holds KeySeed, so the literal branch converts the seed property value
        ' directly.
        If seedSource = "Variable" Then
            mSeed = Convert.ToInt64(GetVariable(seed).Value)
        Else
            mSeed = Convert.ToInt64(prop.Value)
        End If

        ' Reset mode starts at the seed. Database mode may replace this with the stored value in
        ' FetchSavedRowCounter.
        mCurrentValue = mSeed

        Dim execModeCustomProp As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("ExecutionMode")
        If execModeCustomProp IsNot Nothing AndAlso execModeCustomProp.Value IsNot Nothing Then
            ExecutionMode = CType(execModeCustomProp.Value, Enums.SurrogateKeyExecutionMode)
            If ExecutionMode = Enums.SurrogateKeyExecutionMode.SaveCounterToDatabase Then
                Dim storageTableNameProp As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("StorageTableName")
                Dim rowIdentifierProp As IDTSCustomProperty100 = ComponentMetaData.CustomPropertyCollection("RowIdentifier")
                If storageTableNameProp IsNot Nothing AndAlso storageTableNameProp.Value IsNot Nothing Then
                    mTableName = storageTableNameProp.Value.ToString()
                    mRowIdentifier = rowIdentifierProp.Value.ToString()
                    ' Loading is skipped when no table name is set, which leaves the seed as the
                    ' start value.
                    FetchSavedRowCounter()
                End If
            Else
                mCurrentValue = mSeed
            End If
        End If

        ' The output is synchronous, so its columns live in the input's buffer and are looked up
        ' there by lineage ID.
        Dim outc As IDTSOutputColumn100 = ComponentMetaData.OutputCollection(0).OutputColumnCollection(0)
        mKeyBufferIndex = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection(0).Buffer, outc.LineageID)

        If ComponentMetaData.OutputCollection(0).OutputColumnCollection.Count > 1 Then
            mCurrentValueBufferIndex = BufferManager.FindColumnByLineageID(ComponentMetaData.InputCollection(0).Buffer, ComponentMetaData.OutputCollection(0).OutputColumnCollection(1).LineageID)
        End If

    End Sub

    ''' <summary>
    ''' Tells OLE DB connections apart by the connection object's type name. They need positional ?
    ''' markers, while other providers get named @ parameters.
    ''' </summary>
    Private Function IsOledbDataConnection(ByVal conn As DbConnection) As Boolean
        Return (conn.ToString().ToUpper().Contains("OLEDB"))
    End Function

    ''' <summary>
    ''' Reads this component's row from the storage table; if found, its CurrentValue becomes the
    ''' next key, otherwise a row is inserted and the seed is used. In shared mode the inserted
    ''' value is the seed plus one block, so this instance keeps the first block. Example: seed 1,
    ''' increment 1 and 1000 cached values store 1001 and set mMaxCachedValue to 1001.
    ''' </summary>
    Private Sub FetchSavedRowCounter()

        Dim query As String

        ' Obtains the connection through AcquireConnections if the runtime has not done so yet,
        ' passing the last transaction received.
        If mConn Is Nothing Then
            AcquireConnections(mTransaction)
        End If

        If IsOledbDataConnection(mConn) Then
            query = String.Format("select CurrentValue from {0} where RowIdentifier = ?", SharedMethods.FixTableName(mTableName))
        Else
            query = String.Format("select CurrentValue from {0} where RowIdentifier = @RowIdentifier", SharedMethods.FixTableName(mTableName))
        End If

        Dim cmd As DbCommand = SharedMethods.GetCommand(Me.GetConnectionManager("StorageConnectionName"), query, mConn, 0)

        Dim param As DbParameter = cmd.CreateParameter()
        ' One parameter carries the row identifier for both query styles. With OLE DB its name
        ' does not matter, because the ? is bound by position.
        param.ParameterName = "@RowIdentifier"
        param.DbType = DbType.String
        param.Size = 50
        param.Value = mRowIdentifier
        cmd.Parameters.Add(param)

        Dim reader As DbDataReader = Nothing
        Try
        If mConn.State = ConnectionState.Closed Then
            mConn.Open()
        End If

        reader = cmd.ExecuteReader()

        Dim shouldInsertNewRowIdentifier As Boolean = True
        If (reader IsNot Nothing) Then
            If (reader.Read()) Then
                ' For an existing row, the stored value is used as is, the seed is ignored and
                ' mMaxCachedValue stays zero. In shared mode this makes the first row request a
                ' block.
                mCurrentValue = Convert.ToInt64(reader("CurrentValue"))
                shouldInsertNewRowIdentifier = False
            End If
            reader.Close()
        End If

        If shouldInsertNewRowIdentifier Then
            ' Stays zero when not shared, so the new row starts at 0 until the ProcessInput or
            ' PostExecute update overwrites it.
            Dim startingPoint As Int64
            If (mIsShared) Then
                mMaxCachedValue = mSeed + mNumbeOfCachedValues * mIncrement
                startingPoint = mMaxCachedValue
            End If

            Dim insertQuery As String = String.Empty
            If IsOledbDataConnection(mConn) Then
                insertQuery = String.Format("insert into {0}(CurrentValue, RowIdentifier) values(" & startingPoint & ",?)", SharedMethods.FixTableName(mTableName))
            Else
                insertQuery = String.Format("insert into {0}(CurrentValue, RowIdentifier) values(" & startingPoint & ",@RowIdentifier)", SharedMethods.FixTableName(mTableName))
            End If

            Dim insertCMD As DbCommand = SharedMethods.GetCommand(Me.GetConnectionManager("StorageConnectionName"), insertQuery, mConn, 0)
            param = insertCMD.CreateParameter()
            param.ParameterName = "@RowIdentifier"
            param.DbType = DbType.String
            param.Size = 50
            param.Value = mRowIdentifier
            insertCMD.Parameters.Add(param)

            insertCMD.ExecuteNonQuery()
            mCurrentValue = mSeed
        End If

        Finally
            If reader IsNot Nothing Then
                reader.Close()
            End If
            ' The connection is closed after each storage call and reopened by the next one when
            ' its state is Closed.
            mConn.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Stamps each row with mCurrentValue and advances it by mIncrement. In database mode without
    ''' sharing, the whole buffer's range is written to storage first: next key 101, increment 1 and
    ''' 500 rows store 601 before any row is stamped. In shared mode each row checks whether the
    ''' reserved block is used up.
    ''' </summary>
    Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)

        Try
            If (ExecutionMode = Enums.SurrogateKeyExecutionMode.SaveCounterToDatabase AndAlso buffer.RowCount > 0) Then
                If (mIsShared) Then
                    ProcessCachedValue()
                Else
                    UpdateCurrentIncrementValue(mCurrentValue + (mIncrement * buffer.RowCount), 0)
                End If
            End If

            ' Catches a start value already above the ceiling, such as one loaded from storage,
            ' before any row is written.
            CheckForMaxValueHit()

            Do While buffer.NextRow()
                If (ExecutionMode = Enums.SurrogateKeyExecutionMode.SaveCounterToDatabase AndAlso mIsShared) Then
                    ProcessCachedValue()
                End If

                ' Once the ceiling is hit without cycling, later rows get no key and are not
                ' directed, so they never reach the output.
                If (Not mMaxValueHit) Then
                    buffer(mKeyBufferIndex) = mCurrentValue

                    If (mCurrentValueBufferIndex > -1) Then
                        ' Holds this row's key plus one increment; for example, key 41 with
                        ' increment 5 gives 46.
                        buffer(mCurrentValueBufferIndex) = mCurrentValue + mIncrement
                    End If

                    'now is a good time to direct rows to the correct output
                    buffer.DirectRow(ComponentMetaData.OutputCollection(0).ID)

                    ' Example: ceiling 10, increment 1 and current value 10 write key 10. The
                    ' counter then either restarts at the cycle start value or sets the hit flag
                    ' and stops advancing.
                    If ((mCurrentValue + mIncrement) > mMaxValue) Then
                        If mCycleValue Then
                            ' Setting the counter to mCycleStartValue - mIncrement makes the next
                            ' key mCycleStartValue, the same restart point CheckForMaxValueHit uses.
                            mCurrentValue = mCycleStartValue - mIncrement
                        Else
                            mMaxValueHit = True
                        End If
                    End If

                    If Not mMaxValueHit Then
                        mCurrentValue += mIncrement
                    End If
                End If 'If Not MaxValueHit

            Loop

            ' The failure is raised only after the last buffer, so every row up to the ceiling has
            ' already been sent on.
            If (mMaxValueHit And buffer.EndOfRowset) Then
                Throw New Exception(String.Format("Seed value reached the max value of {0} and the setting for 'Cycle Max Value' is set to false.", mMaxValue))
            End If
        Catch ex As Exception
            ' Any error, including the ceiling failure, is rethrown as a plain Exception with the
            ' original message prefixed. The original is not attached as an inner exception.
            Throw New Exception("ProcessInput failed: " & ex.Message)
        End Try

    End Sub 'ProcessInput 

    ''' <summary>
    ''' Sets mMaxValueHit when the current value passes the ceiling. With cycling on, it restarts
    ''' at mCycleStartValue and clears the flag.
    ''' </summary>
    Private Sub CheckForMaxValueHit()
        ' Example: a stored start of 2147483648 with ceiling 2147483647 restarts at
        ' CycleStartValue when cycling is on. With cycling off the flag stays set and ProcessInput
        ' stamps nothing further.
        If (mCurrentValue > mMaxValue) Then
            mMaxValueHit = True

            If mCycleValue Then
                mCurrentValue = mCycleStartValue
                mMaxValueHit = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Requests a new block of mIncrement times mNumbeOfCachedValues from the shared row when none
    ''' is held or the next key would pass the block end, then rechecks the ceiling. Returns True
    ''' when a block was requested. Example: stored value 2001, no block held, 1000 values and
    ''' increment 1 give keys from 2001 with block end 3001.
    ''' </summary>
    Public Function ProcessCachedValue() As Boolean
        If (mCurrentValue + mIncrement > mMaxCachedValue OrElse mMaxCachedValue = 0) Then
            UpdateCurrentIncrementValue(mCurrentValue, mIncrement * mNumbeOfCachedValues)
            CheckForMaxValueHit()
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' In database mode, writes the next unused key back to storage, or the seed when
    ''' ResetSeedValueAfterRun is on, so the following run continues or restarts from there.
    ''' </summary>
    Public Overrides Sub PostExecute()
        MyBase.PostExecute()
        If (ExecutionMode = Enums.SurrogateKeyExecutionMode.SaveCounterToDatabase) Then
            If (mResetValue) Then
                UpdateCurrentIncrementValue(mSeed, 0)
            Else
                UpdateCurrentIncrementValue(mCurrentValue, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds one of three updates. Shared with a block size adds that size to the stored value and
    ''' reads the result back. Shared without a block writes currentValue only when the row still
    ''' holds this instance's block end or a smaller value. Unshared simply overwrites. Example of
    ''' the conditional form: with block end 3001 still stored and next key 2500, it writes 2500; if
    ''' another instance has moved the row to 4001, it is left alone.
    ''' </summary>
    Private Sub UpdateCurrentIncrementValue(ByVal currentValue As Int64, ByVal cacheIncrement As Int64)
        Try
            Dim query As String
            Dim tableName As String = SharedMethods.FixTableName(mTableName)
            If (mIsShared) Then
                If (cacheIncrement > 0) Then
                    If IsOledbDataConnection(mConn) Then
                        query = String.Format("update {0} set CurrentValue = CurrentValue + ? where RowIdentifier = ? ", tableName) & ControlChars.CrLf
                        ' The read-back puts the row identifier in the SQL as a literal with
                        ' single quotes doubled, because the one row-identifier parameter is
                        ' already bound to the update.
                        query += String.Format("select CurrentValue from {0} where RowIdentifier = '{1}' ", tableName, mRowIdentifier.Replace("'", "''"))
                    Else
                        query = String.Format("update {0} set CurrentValue = CurrentValue + @CurrentValue where RowIdentifier = @RowIdentifier ", tableName) & ControlChars.CrLf
                        query += String.Format("select CurrentValue from {0} where RowIdentifier = '{1}' ", tableName, mRowIdentifier.Replace("'", "''"))
                    End If
                Else
                    If IsOledbDataConnection(mConn) Then
                        ' mMaxCachedValue and currentValue go into the SQL text as numbers. The ?
                        ' or @ markers cover only the new value and the row identifier.
                        query = String.Format("update {0} set CurrentValue = ? where RowIdentifier = ? and (CurrentValue=" & mMaxCachedValue & " or " & currentValue & " > CurrentValue)", tableName)
                    Else
                        query = String.Format("update {0} set CurrentValue = @CurrentValue where RowIdentifier = @RowIdentifier and (CurrentValue=" & mMaxCachedValue & " or " & currentValue & " > CurrentValue)", tableName)
                    End If
                End If
            Else
                If IsOledbDataConnection(mConn) Then
                    query = String.Format("update {0} set CurrentValue = ? where RowIdentifier = ?", tableName)
                Else
                    query = String.Format("update {0} set CurrentValue = @CurrentValue where RowIdentifier = @RowIdentifier", tableName)
                End If
            End If


            Dim cmd As DbCommand = SharedMethods.GetCommand(GetConnectionManager("StorageConnectionName"), query, mConn, 0)

            Dim param As DbParameter = cmd.CreateParameter()
            param.ParameterName = "@RowIdentifier"
            param.DbType = DbType.String
            param.Size = 50
            param.Value = mRowIdentifier

            Dim param1 As DbParameter = cmd.CreateParameter()
            param1.ParameterName = "@CurrentValue"
            param1.DbType = DbType.Int64
            If (mIsShared AndAlso cacheIncrement > 0) Then
                param1.Value = cacheIncrement
            Else
                param1.Value = currentValue
            End If
            ' The value parameter is added before the row identifier to match the order of the ?
            ' markers in each query, which OLE DB binds by position.
            cmd.Parameters.Add(param1)

            cmd.Parameters.Add(param)

            If mConn.State = ConnectionState.Closed Then
                mConn.Open()
            End If

            ' The shared block request runs as one batch: the update adds cacheIncrement and the
            ' select then returns the new stored value, so the value before the update is that
            ' minus cacheIncrement. If that earlier value is beyond the current block end, it
            ' becomes the start of this instance's new block. Example: stored 1001, block size
            ' 1000 gives keys 1001..2000 here and leaves 2001 in the table for the next caller.
            If (mIsShared AndAlso cacheIncrement > 0) Then
                ' Without a package transaction, a local transaction wraps the update and the read
                ' so both commit together. Inside a package transaction, the connection obtained
                ' with that transaction is used as is.
                Dim blockTransaction As DbTransaction = Nothing
                If Not mIsPackageUsingTransaction Then
                    blockTransaction = mConn.BeginTransaction()
                    cmd.Transaction = blockTransaction
                End If
                Dim reader As DbDataReader = cmd.ExecuteReader()
                Dim tempCurrentValue As Int64
                If (reader IsNot Nothing) Then
                    If (reader.Read()) Then
                        tempCurrentValue = Convert.ToInt64(reader("CurrentValue")) - cacheIncrement
                        ' A result that is not beyond the current block end leaves mCurrentValue
                        ' and mMaxCachedValue unchanged.
                        If (tempCurrentValue > mMaxCachedValue) Then
                            mCurrentValue = tempCurrentValue
                            mMaxCachedValue = tempCurrentValue + cacheIncrement
                        End If
                    End If
                    reader.Close()
                End If
                If blockTransaction IsNot Nothing Then
                    blockTransaction.Commit()
                End If
            Else
                cmd.ExecuteNonQuery()
            End If
        Catch ex As Exception
            ' Failures from both the ProcessInput and PostExecute calls surface with this one
            ' message prefix.
            Throw New PipelineComponentHResultException("UpdateCurrentIncrementValue (PostExecute) failed: " & ex.Message, -1)
        Finally
            mConn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The transaction handed to AcquireConnections, kept so FetchSavedRowCounter can obtain the
    ''' connection itself with the same transaction.
    ''' </summary>
    Private mTransaction As Object

    ''' <summary>
    ''' Records whether a package transaction exists. In database mode it takes the first runtime
    ''' connection manager and gets a connection from it; other modes open nothing and leave mConn
    ''' unset.
    ''' </summary>
    Public Overrides Sub AcquireConnections(ByVal transaction As Object)
        mTransaction = transaction
        mIsPackageUsingTransaction = (transaction IsNot Nothing)

        If (ExecutionMode = Enums.SurrogateKeyExecutionMode.SaveCounterToDatabase) Then
            Dim runtimeConnectionManager As ConnectionManager = Me.GetConnectionManager(0)
            mConn = Me.GetConnectionFromConnectionManager(transaction, runtimeConnectionManager, False)
        End If
    End Sub

End Class
End Namespace
