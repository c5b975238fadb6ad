Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports ZENMEFEN.TaskFactory.Enums

''' <summary>
''' Does the data flow engine's part for one transform: an upstream output of string
''' columns, the component created from its class, a path to its input, the columns it reads, and
''' one buffer of rows through PreExecute, PrimeOutput (for asynchronous outputs) and ProcessInput. Validate, where the licence check
''' sits, is not called: the tests start behind it.
''' </summary>
Friend Class PipelineHarness
    Public ReadOnly Pipe As New MainPipeClass()
    Public ReadOnly Component As IDTSComponentMetaData100
    Public ReadOnly Wrapper As CManagedComponentWrapper

    Public Sub New(ByVal componentType As Type, ParamArray columnNames As String())
        Me.New(componentType, Nothing, columnNames)
    End Sub

    ''' <param name="beforeAttach">What the designer does between adding the component and connecting its input.</param>
    Public Sub New(ByVal componentType As Type, ByVal beforeAttach As Action(Of PipelineHarness), ParamArray columnNames As String())
        Dim source = Pipe.ComponentMetaDataCollection.New()
        source.Name = "Source"
        Dim output = source.OutputCollection.New()
        output.Name = "Source Output"
        For Each name In columnNames
            Dim column = output.OutputColumnCollection.New()
            column.Name = name
            column.SetDataTypeProperties(DataType.DT_WSTR, 100, 0, 0, 0)
        Next

        Component = Pipe.ComponentMetaDataCollection.New()
        Component.ComponentClassID = componentType.AssemblyQualifiedName
        Wrapper = Component.Instantiate()
        Wrapper.ProvideComponentProperties()
        ' The designer names every component it adds.
        If String.IsNullOrEmpty(Component.Name) Then Component.Name = componentType.Name
        If beforeAttach IsNot Nothing Then beforeAttach(Me)
        Pipe.PathCollection.New().AttachPathAndPropagateNotifications(output, Component.InputCollection(0))
    End Sub

    Public Function UseColumn(ByVal name As String) As IDTSInputColumn100
        Dim input = Component.InputCollection(0)
        Dim virtualInput = input.GetVirtualInput()
        Return Wrapper.SetUsageType(input.ID, virtualInput, virtualInput.VirtualInputColumnCollection(name).LineageID, DTSUsageType.UT_READWRITE)
    End Function

    ''' <summary>Gives an input column the Action and ActionParameters properties the data cleansing editors save.</summary>
    Public Sub SetAction(ByVal columnName As String, ByVal action As DataCleansingActionEnum, ParamArray parameters As String())
        Dim column = UseColumn(columnName)
        Dim actionProperty = column.CustomPropertyCollection.New()
        actionProperty.Name = "Action"
        actionProperty.Value = CInt(action)
        Dim xml = String.Concat(parameters.Select(Function(value, i) "<Parameter><Name>P" & (i + 1) & "</Name><BindingType>Direct</BindingType><Value>" & value & "</Value></Parameter>"))
        Dim parametersProperty = column.CustomPropertyCollection.New()
        parametersProperty.Name = "ActionParameters"
        parametersProperty.Value = If(parameters.Length = 0, "", "<ParameterList>" & xml & "</ParameterList>")
        Dim outputAction = column.CustomPropertyCollection.New()
        outputAction.Name = "OutputAction"
        outputAction.Value = OutputActionEnum.ReplaceColumn
    End Sub

    ''' <summary>The buffers of the asynchronous outputs (SynchronousInputID 0), in output order, filled by the last Run.</summary>
    Public AsyncBuffers As IDTSBuffer100()

    ''' <summary>Runs the rows through the component; returns the buffer, where each row keeps the output it was sent to.</summary>
    Public Function Run(ParamArray rows As Object()()) As IDTSBuffer100
        Wrapper.PreExecute()
        Dim asyncOutputs = Component.OutputCollection.Cast(Of IDTSOutput100)().Where(Function(o) o.SynchronousInputID = 0).ToArray()
        AsyncBuffers = asyncOutputs.Select(Function(o) Pipe.BufferManager.CreateBuffer(o.Buffer, Component)).ToArray()
        If asyncOutputs.Length > 0 Then Wrapper.PrimeOutput(asyncOutputs.Length, asyncOutputs.Select(Function(o) o.ID).ToArray(), AsyncBuffers)
        Dim input = Component.InputCollection(0)
        Dim buffer = Pipe.BufferManager.CreateBuffer(input.Buffer, Component)
        For Each row In rows
            Dim index = buffer.AddRow()
            For i = 0 To row.Length - 1
                buffer.SetValue(index, i, row(i))
            Next
        Next
        buffer.SetEndOfRowset()
        Wrapper.ProcessInput(input.ID, buffer)
        Return buffer
    End Function

    Public Function OutputID(ByVal index As Integer) As Integer
        Return Component.OutputCollection(index).ID
    End Function
End Class

''' <summary>Collects what a task reports.</summary>
Friend Class RecordingEvents
    Implements IDTSComponentEvents

    Public ReadOnly Errors As New List(Of String)
    Public ReadOnly Warnings As New List(Of String)
    ''' <summary>What FireQueryCancel answers: True when the user cancels the run.</summary>
    Public CancelRequested As Boolean

    Public Function FireError(errorCode As Integer, subComponent As String, description As String, helpFile As String, helpContext As Integer) As Boolean Implements IDTSInfoEvents.FireError
        Errors.Add(description)
        Return False
    End Function

    Public Sub FireWarning(warningCode As Integer, subComponent As String, description As String, helpFile As String, helpContext As Integer) Implements IDTSInfoEvents.FireWarning
        Warnings.Add(description)
    End Sub

    Public Sub FireInformation(informationCode As Integer, subComponent As String, description As String, helpFile As String, helpContext As Integer, ByRef fireAgain As Boolean) Implements IDTSInfoEvents.FireInformation
    End Sub

    Public Sub FireProgress(progressDescription As String, percentComplete As Integer, progressCountLow As Integer, progressCountHigh As Integer, subComponent As String, ByRef fireAgain As Boolean) Implements IDTSComponentEvents.FireProgress
    End Sub

    Public Sub FireCustomEvent(eventName As String, eventText As String, ByRef arguments() As Object, subComponent As String, ByRef fireAgain As Boolean) Implements IDTSComponentEvents.FireCustomEvent
    End Sub

    Public Function FireQueryCancel() As Boolean Implements IDTSComponentEvents.FireQueryCancel
        Return CancelRequested
    End Function

    Public Sub FireBreakpointHit(breakpointTarget As BreakpointTarget) Implements IDTSComponentEvents.FireBreakpointHit
    End Sub
End Class
