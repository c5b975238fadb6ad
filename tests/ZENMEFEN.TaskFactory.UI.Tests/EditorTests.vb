Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Design

''' <summary>
''' Does the designer's part for one pipeline component: creates it in a data flow, makes its editor from the
''' UITypeName the component names, opens it, changes one field, saves, and reads what the component now holds.
''' </summary>
Public Class EditorTests

    Shared Sub New()
        ' The expression editors compile their expressions on OK; Mono's VB code provider runs "vbnc", which stubs/vbnc
        ' hands on to the SDK's compiler.
        Dim shim = IO.Path.GetFullPath(IO.Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "stubs", "vbnc"))
        Environment.SetEnvironmentVariable("PATH", shim & IO.Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
    End Sub

    ''' <summary>Creates the component in a data flow (new unless given), as the designer does when it is dropped.</summary>
    Friend Shared Function AddComponent(ByVal componentType As Type, Optional ByVal pipe As MainPipe = Nothing) As IDTSComponentMetaData100
        pipe = If(pipe, New MainPipeClass())
        Dim component = pipe.ComponentMetaDataCollection.New()
        component.ComponentClassID = componentType.AssemblyQualifiedName
        component.Instantiate().ProvideComponentProperties()
        Return component
    End Function

    ''' <summary>The editor class the component's DtsPipelineComponent attribute names, made in the UI assembly.</summary>
    Friend Shared Function EditorFor(ByVal componentType As Type) As IDtsComponentUI
        Dim attribute = DirectCast(componentType.GetCustomAttributes(GetType(DtsPipelineComponentAttribute), False).Single(), DtsPipelineComponentAttribute)
        Dim parts = attribute.UITypeName.Split(","c)
        Assert.Equal("ZENMEFEN.TaskFactory140.UI", parts(1).Trim())
        Dim uiAssembly = GetType(ZENMEFEN.TaskFactory.BaseForm).Assembly
        Return DirectCast(Activator.CreateInstance(uiAssembly.GetType(parts(0).Trim(), True)), IDtsComponentUI)
    End Function

    ''' <summary>
    ''' Opens the editor modally and, once it shows, lets the user's part run on it; returns what Edit returns and
    ''' the texts of any message box that came up (closed so that the test never hangs).
    ''' </summary>
    Friend Shared Function RunEditor(ByVal editor As IDtsComponentUI, ByVal userPart As Action(Of Form), ByRef messages As String) As Boolean
        Dim package As New Package()
        Return Run(Function() editor.Edit(Nothing, package.Variables, package.Connections), userPart, messages)
    End Function

    ''' <summary>The same for a task's editor form, shown as the designer shows the view it gets.</summary>
    Friend Shared Function RunForm(ByVal view As Form, ByVal userPart As Action(Of Form), ByRef messages As String) As Boolean
        Return Run(Function() view.ShowDialog() = DialogResult.OK, userPart, messages)
    End Function

    ''' <summary>The editor is the first form of editorType that opens (a BaseForm unless told).</summary>
    Friend Shared Function Run(ByVal showEditor As Func(Of Boolean), ByVal userPart As Action(Of Form), ByRef messages As String, Optional ByVal editorType As Type = Nothing) As Boolean
        editorType = If(editorType, GetType(ZENMEFEN.TaskFactory.BaseForm))
        Dim seen As New List(Of String)
        Dim ticks As Integer = 0
        Dim acted As Boolean = False
        Dim editorForm As Form = Nothing
        Using timer As New Timer() With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    ticks += 1
                    Dim othersOpen = False
                    For Each open As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
                        If editorForm Is Nothing AndAlso editorType.IsInstanceOfType(open) Then
                            editorForm = open
                        ElseIf open IsNot editorForm Then
                            seen.Add(open.Text & ": " & AllText(open))
                            othersOpen = othersOpen OrElse open.Visible
                            open.Close()
                        End If
                    Next
                    ' A box shown while the editor loads (e.g. the licence manager's error) holds its Load up: act
                    ' only once no such box is open.
                    If editorForm IsNot Nothing AndAlso Not acted AndAlso Not othersOpen Then
                        acted = True
                        ' Posted, not called: a message box the user's part opens then runs its own loop, in which
                        ' this timer still ticks and closes it.
                        Dim target = editorForm
                        target.BeginInvoke(New MethodInvoker(Sub() userPart(target)))
                    ElseIf ticks > 30 Then
                        ' A field that fails its validation (e.g. one left blank by a failed load) must not hold the
                        ' dialog open.
                        For Each open As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().ToList()
                            AddHandler open.FormClosing, Sub(closing, e) e.Cancel = False
                            open.Close()
                        Next
                    End If
                End Sub
            timer.Start()
            Dim result = showEditor()
            timer.Stop()
            messages = String.Join(Environment.NewLine, seen)
            Return result
        End Using
    End Function

    Private Shared Function AllText(ByVal control As Control) As String
        Return String.Join(" ", control.Controls.Cast(Of Control)().Select(Function(c) c.Text & " " & AllText(c)))
    End Function

    Friend Shared Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return DirectCast(form.Controls.Find(name, True).Single(), T)
    End Function

    <Fact>
    Public Sub SurrogateKeyEditorSavesTheKeyColumnNameIntoTheComponent()
        Dim componentType = GetType(ZENMEFEN.TaskFactory.SurrogateKeyTransform.SurrogateKeyTransform)
        Dim component = AddComponent(componentType)
        Dim editor = EditorFor(componentType)
        editor.Initialize(component, Nothing)
        Dim messages As String = Nothing

        Dim saved = RunEditor(editor,
            Sub(form)
                Find(Of Control)(form, "OutputColumnName").Text = "CustomerKey"
                Find(Of Button)(form, "SaveButton").PerformClick()
            End Sub, messages)

        Assert.True(saved, messages)
        Assert.Equal("CustomerKey", component.CustomPropertyCollection("KeyColumnName").Value)
        Assert.Equal("CustomerKey", component.OutputCollection(0).OutputColumnCollection(0).Name)
    End Sub

    <Fact>
    Public Sub SurrogateKeyEditorRefusesABlankKeyColumnNameAndSavesNothing()
        Dim componentType = GetType(ZENMEFEN.TaskFactory.SurrogateKeyTransform.SurrogateKeyTransform)
        Dim component = AddComponent(componentType)
        Dim before = component.CustomPropertyCollection("KeyColumnName").Value
        Dim editor = EditorFor(componentType)
        editor.Initialize(component, Nothing)
        Dim messages As String = Nothing

        Dim saved = RunEditor(editor,
            Sub(form)
                Find(Of Control)(form, "OutputColumnName").Text = " "
                Find(Of Button)(form, "SaveButton").PerformClick()
            End Sub, messages)

        Assert.False(saved)
        ' The validation message comes up in an "Information" box (its text is drawn, not held in a control).
        Assert.Contains("Information:", messages)
        Assert.Equal(before, component.CustomPropertyCollection("KeyColumnName").Value)
    End Sub

    <Fact>
    Public Sub ConditionalSplitEditorSavesTheDefaultOutputNameAndKeepsTheConditionOutput()
        Dim componentType = GetType(ZENMEFEN.TaskFactory.AdvancedConditionalSplitTransform.AdvancedConditionalSplitTransform)
        Dim component = AddComponent(componentType)
        Dim always = component.OutputCollection.New()
        always.Name = "Always"
        always.SynchronousInputID = component.InputCollection(0).ID
        always.ExclusionGroup = 1
        For Each setting In {({"Expression", "1 = 1"}), ({"FriendlyExpression", "1 = 1"}), ({"LastError", ""})}
            Dim expression = always.CustomPropertyCollection.New()
            expression.Name = setting(0)
            expression.Value = setting(1)
        Next
        Dim editor = EditorFor(componentType)
        editor.Initialize(component, Nothing)
        Dim messages As String = Nothing

        Dim saved = RunEditor(editor,
            Sub(form)
                Find(Of Control)(form, "DefaultOutputNameTextbox").Text = "Other Rows"
                Find(Of DevExpress.XtraEditors.CheckEdit)(form, "SendRowsMatchingOutputCheckbox").Checked = True
                Find(Of DevExpress.XtraEditors.SimpleButton)(form, "OKButton").PerformClick()
            End Sub, messages)

        Assert.True(saved, messages)
        Assert.Equal("Other Rows", component.OutputCollection(0).Name)
        Assert.Equal(True, component.CustomPropertyCollection("SendRowsToAllMatchingOutputs").Value)
        Assert.Equal("1 = 1", component.OutputCollection("Always").CustomPropertyCollection("FriendlyExpression").Value)
    End Sub

    <Fact>
    Public Sub DerivedColumnEditorSavesAChangedExpressionAndTheWarningLimit()
        Dim componentType = GetType(ZENMEFEN.TaskFactory.AdvancedDerivedColumnTransform.AdvancedDerivedColumnTransform)
        Dim component = AddComponent(componentType)
        Dim label = component.OutputCollection(0).OutputColumnCollection.New()
        label.Name = "Label"
        label.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, 50, 0, 0, 0)
        For Each setting In {({"Expression", "'A'"}), ({"FriendlyExpression", "'A'"}), ({"LastError", ""})}
            Dim expression = label.CustomPropertyCollection.New()
            expression.Name = setting(0)
            expression.Value = setting(1)
        Next
        Dim editor = EditorFor(componentType)
        editor.Initialize(component, Nothing)
        Dim messages As String = Nothing

        Dim saved = RunEditor(editor,
            Sub(form)
                Find(Of ZENMEFEN.TaskFactory.AdvancedExpressionControl)(form, "AdvancedExpressionControl1").GetRowData(0).Expression = "'B'"
                Find(Of NumericUpDown)(form, "upDownMaxWarnings").Value = 7
                Find(Of DevExpress.XtraEditors.SimpleButton)(form, "OKButton").PerformClick()
            End Sub, messages)

        Assert.True(saved, messages)
        Assert.Equal("'B'", component.OutputCollection(0).OutputColumnCollection("Label").CustomPropertyCollection("FriendlyExpression").Value)
        Assert.Equal(7D, Convert.ToDecimal(component.CustomPropertyCollection("MaxWarnings").Value))
    End Sub

    ''' <summary>The designer's services: the package's connections and variables, and the data flow if given.</summary>
    Friend NotInheritable Class Services
        Implements IServiceProvider, Microsoft.SqlServer.Dts.Design.IDtsPipelineEnvironmentService
        Private ReadOnly _connections As Microsoft.SqlServer.Dts.Runtime.Design.DtsConnectionService
        Public ReadOnly Property PipelineTaskHost As TaskHost Implements Microsoft.SqlServer.Dts.Design.IDtsPipelineEnvironmentService.PipelineTaskHost
        Public Sub New(ByVal package As Package, Optional ByVal dataFlow As TaskHost = Nothing)
            _connections = New Microsoft.SqlServer.Dts.Runtime.Design.DtsConnectionService(package.Connections)
            PipelineTaskHost = dataFlow
        End Sub
        Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
            If serviceType Is GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService) Then Return _connections
            If serviceType Is GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService) Then Return New Microsoft.SqlServer.Dts.Runtime.Design.DtsVariableService()
            If serviceType Is GetType(Microsoft.SqlServer.Dts.Design.IDtsPipelineEnvironmentService) AndAlso PipelineTaskHost IsNot Nothing Then Return Me
            Return Nothing
        End Function
    End Class

    <Fact>
    Public Sub ExpressionTaskEditorSavesAChangedValueIntoTheTasksVariableColumns()
        Dim package As New Package()
        package.Variables.Add("Greeting", False, "User", "Hello")
        Dim host = DirectCast(package.Executables.Add(GetType(ZENMEFEN.TaskFactory.ExpressionTask.ExpressionTask).AssemblyQualifiedName), TaskHost)
        Dim row As New ZENMEFEN.TaskFactory.ExpressionColumn() With {.Name = "User::Greeting", .Expression = "Hello",
            .ColumnAction = ZENMEFEN.TaskFactory.enumExpressionTaskAction.SetVarFromDirectValue, .DataType = ZENMEFEN.TaskFactory.Enums.DataTypeEnum.DT_WSTR}
        host.Properties("VariableColumns").SetValue(host, ZENMEFEN.TaskFactory.ExpressionBaseUtil.SerializeVariableColumnsToXml(New List(Of ZENMEFEN.TaskFactory.ExpressionColumn) From {row}))
        Dim editor As New ZENMEFEN.TaskFactory.ExpressionTask.UI.ExpressionTaskUI()
        editor.Initialize(host, New Services(package))
        Dim messages As String = Nothing

        Dim saved = RunForm(DirectCast(editor.GetView(), Form),
            Sub(form)
                Find(Of ZENMEFEN.TaskFactory.AdvancedExpressionControl)(form, "AdvancedExpressionControl1").GetRowData(0).Expression = "Goodbye"
                Find(Of DevExpress.XtraEditors.SimpleButton)(form, "OKButton").PerformClick()
            End Sub, messages)

        Assert.True(saved, messages)
        Dim columns = ZENMEFEN.TaskFactory.ExpressionBaseUtil.DeSerializeVariableColumnsFromXml(CStr(host.Properties("VariableColumns").GetValue(host)), ZENMEFEN.TaskFactory.ExpressionMode.ExpressionTask)
        Assert.Equal("Goodbye", columns.Single().Expression)
    End Sub

    <Fact>
    Public Sub CompressionEditorCreatesTheNewSourceVariableInTheTask()
        Dim package As New Package()
        Dim host = DirectCast(package.Executables.Add(GetType(ZENMEFEN.TaskFactory.CompressionTask.CompressionTask).AssemblyQualifiedName), TaskHost)
        Dim editor As New ZENMEFEN.TaskFactory.CompressionTask.UI.CompressionTaskUI()
        editor.Initialize(host, New Services(package))
        Dim messages As String = Nothing

        RunForm(DirectCast(editor.GetView(), Form),
            Sub(form)
                Find(Of DevExpress.XtraEditors.ComboBoxEdit)(form, "SourceVariablesComboBox").SelectedItem = "<Create New Variable...>"
                form.Close()
            End Sub, messages)

        Assert.True(host.Variables.Contains("User::Variable"), messages)
    End Sub

    <Fact>
    Public Sub PgpEditorSavesTheVerifyActionAndItsFilesIntoTheTask()
        Dim package As New Package()
        For Each name In {"data.txt", "data.sig", "pubring.gpg"}
            package.Connections.Add("FILE").Name = name
        Next
        Dim host = DirectCast(package.Executables.Add(GetType(ZENMEFEN.TaskFactory.PGPTask.PGPTask).AssemblyQualifiedName), TaskHost)
        host.Variables.Add("Verified", False, "User", False)
        Dim editor As New ZENMEFEN.TaskFactory.PGPTask.UI.PGPTaskUI()
        editor.Initialize(host, New Services(package))
        Dim messages As String = Nothing

        Dim saved = RunForm(DirectCast(editor.GetView(), Form),
            Sub(form)
                Find(Of DevExpress.XtraEditors.LookUpEdit)(form, "ActionLookupEdit").EditValue = ZENMEFEN.TaskFactory.Enums.PGPTaskActionEnum.Verify_File_Signature
                Find(Of DevExpress.XtraEditors.ComboBoxEdit)(form, "VerifySourceFileCombobox").SelectedItem = "data.txt"
                Find(Of DevExpress.XtraEditors.ComboBoxEdit)(form, "VerifySignatureFileCombobox").SelectedItem = "data.sig"
                Find(Of DevExpress.XtraEditors.ComboBoxEdit)(form, "VerifyPublicKeyRingFileCombobox").SelectedItem = "pubring.gpg"
                Find(Of DevExpress.XtraEditors.ComboBoxEdit)(form, "VerifyResultsVariableCombobox").SelectedItem = "User::Verified"
                Find(Of DevExpress.XtraEditors.SimpleButton)(form, "SaveButton").PerformClick()
            End Sub, messages)

        Assert.True(saved, messages)
        Assert.Equal(ZENMEFEN.TaskFactory.Enums.PGPTaskActionEnum.Verify_File_Signature, host.Properties("TaskAction").GetValue(host))
        Assert.Equal("data.txt", host.Properties("SourceFile").GetValue(host))
        Assert.Equal("pubring.gpg", host.Properties("PublicKeyRing").GetValue(host))
        Assert.Equal("User::Verified", host.Properties("ResultsVariable").GetValue(host))
    End Sub

    <Fact>
    Public Sub AddressParseEditorSavesTheAddressColumnAndTheOutputCase()
        Dim componentType = GetType(ZENMEFEN.TaskFactory.AddressParseTransform.AddressParseTransform)
        Dim pipe As New MainPipeClass()
        Dim upstream = pipe.ComponentMetaDataCollection.New().OutputCollection.New()
        Dim address = upstream.OutputColumnCollection.New()
        address.Name = "FullAddress"
        address.SetDataTypeProperties(Microsoft.SqlServer.Dts.Runtime.Wrapper.DataType.DT_WSTR, 200, 0, 0, 0)
        Dim component = pipe.ComponentMetaDataCollection.New()
        component.ComponentClassID = componentType.AssemblyQualifiedName
        component.Instantiate().ProvideComponentProperties()
        pipe.PathCollection.New().AttachPathAndPropagateNotifications(upstream, component.InputCollection(0))
        Dim editor = EditorFor(componentType)
        editor.Initialize(component, Nothing)
        Dim messages As String = Nothing

        Dim saved = RunEditor(editor,
            Sub(form)
                Find(Of DevExpress.XtraEditors.ComboBoxEdit)(form, "ColumnsSourceComboBox").EditValue = "SingleColumn"
                Find(Of DevExpress.XtraEditors.ComboBoxEdit)(form, "Address1SourceComboBox").EditValue = "FullAddress"
                Find(Of DevExpress.XtraEditors.ComboBoxEdit)(form, "OutputCaseComboBox").EditValue = "UpperCase"
                Find(Of DevExpress.XtraEditors.SimpleButton)(form, "SaveButton").PerformClick()
            End Sub, messages)

        Assert.True(saved, messages)
        Assert.Equal("FullAddress", component.CustomPropertyCollection("Address1Source").Value)
        Assert.Equal(ZENMEFEN.TaskFactory.Enums.AddressParseCaseOutput.UpperCase, component.CustomPropertyCollection("OutputCase").Value)
        ' The transform validates only once every upstream column is an input and the output list is recorded.
        Assert.Equal("FullAddress", component.InputCollection(0).InputColumnCollection(0).Name)
        Assert.NotNull(component.CustomPropertyCollection("OutputColumns").Value)
    End Sub

    <Fact>
    Public Sub AdvancedEmailEditorSavesTheRecipientAndTheSmtpConnectionAndKeepsTheSubject()
        Dim package As New Package()
        Dim mail = package.Connections.Add("EmailConnectionManager")
        mail.Name = "Mail"
        DirectCast(mail.InnerObject, ZENMEFEN.TaskFactory.EmailConnectionManager.EmailConnectionManager).MailAccountType = ZENMEFEN.TaskFactory.Enums.MailAccountTypeEnum.SMTP__For_Sending_Emails
        Dim host = DirectCast(package.Executables.Add(GetType(ZENMEFEN.TaskFactory.AdvancedEmailTask.AdvancedEmailTask).AssemblyQualifiedName), TaskHost)
        host.Properties("Subject").SetValue(host, "Report")
        Dim editor As New ZENMEFEN.TaskFactory.AdvancedEmailTask.UI.AdvancedEmailUI()
        editor.Initialize(host, New Services(package))
        Dim messages As String = Nothing

        Dim saved = RunForm(DirectCast(editor.GetView(), Form),
            Sub(form)
                Find(Of DevExpress.XtraEditors.TextEdit)(form, "SendToTextbox").Text = "ann@example.org"
                Find(Of DevExpress.XtraEditors.ComboBoxEdit)(form, "EmailConnectionManagerComboBox").SelectedItem = "Mail"
                Find(Of DevExpress.XtraEditors.SimpleButton)(form, "OKButton").PerformClick()
            End Sub, messages)

        Assert.True(saved, messages)
        Assert.Equal("ann@example.org", host.Properties("SendTo").GetValue(host))
        Assert.Equal("Mail", host.Properties("MailConnection").GetValue(host))
        Assert.Equal("Report", host.Properties("Subject").GetValue(host))
    End Sub

    <Fact>
    Public Sub SftpConnectionEditorShowsThePasswordBoxWhileByPasswordIsChecked()
        Dim package As New Package()
        Dim manager = package.Connections.Add(GetType(ZENMEFEN.TaskFactory.SFTPConnectionManager.SFTPConnectionManager).AssemblyQualifiedName)
        ' A connection type that offers key files too, so that By Password is the saved choice and not forced.
        manager.Properties("ConnectionType").SetValue(manager, ZENMEFEN.TaskFactory.Enums.ConnectionTypeEnum.SFTP__SSH_FTP_LEGACY)
        manager.Properties("AuthenticationMode").SetValue(manager, ZENMEFEN.TaskFactory.Enums.SFTPAuthenticationMode.ByPassword)
        manager.Properties("Host").SetValue(manager, "127.0.0.1")
        Dim editor As New ZENMEFEN.TaskFactory.SFTPConnectionManager.UI.SFTPConnectionManagerUI()
        editor.Initialize(manager, New Services(package))
        Dim messages As String = Nothing
        Dim shown As New Dictionary(Of String, Boolean)
        Dim checkedIndex As Integer = -2

        Run(Function() editor.[New](Nothing, package.Connections, Nothing),
            Sub(form)
                For Each name In {"PasswordTextbox", "PrivateKeyTextbox", "PassphraseTextbox"}
                    shown(name) = Find(Of Control)(form, name).Visible
                Next
                checkedIndex = Find(Of DevExpress.XtraEditors.RadioGroup)(form, "AuthenticationModeRadio").SelectedIndex
                form.Close()
            End Sub, messages, GetType(ZENMEFEN.TaskFactory.SFTPConnectionManager.UI.SFTPConnectionManagerForm))

        Assert.Equal(0, checkedIndex)
        Assert.True(shown("PasswordTextbox"), messages)
        Assert.False(shown("PrivateKeyTextbox"))
        Assert.False(shown("PassphraseTextbox"))
    End Sub

    <Fact>
    Public Sub ExecuteProcessEditorSavesTheDeletionOfEveryStep()
        Dim package As New Package()
        Dim host = DirectCast(package.Executables.Add(GetType(ZENMEFEN.TaskFactory.AdvancedExecuteProcessTask.AdvancedExecuteProcessTask).AssemblyQualifiedName), TaskHost)
        Dim steps As New List(Of ZENMEFEN.TaskFactory.AdvancedExecuteProcessTask.ProcessStep) From {
            New ZENMEFEN.TaskFactory.AdvancedExecuteProcessTask.ProcessStep() With {.StepName = "List", .StepCommand = "ls", .StepOrder = 1}}
        host.Properties("ProcessSteps").SetValue(host, ZENMEFEN.TaskFactory.SharedMethods.SerializeListObject(steps))
        Dim editor As New ZENMEFEN.TaskFactory.AdvancedExecuteProcessTask.UI.AdvancedExecuteProcessTaskUI()
        editor.Initialize(host, New Services(package))
        Dim messages As String = Nothing

        Dim saved = RunForm(DirectCast(editor.GetView(), Form),
            Sub(form)
                ' Deleting a step removes it from the list that the grid shows.
                DirectCast(Find(Of DevExpress.XtraGrid.GridControl)(form, "GridControl1").DataSource, Collections.IList).Clear()
                Find(Of DevExpress.XtraEditors.SimpleButton)(form, "SaveButton").PerformClick()
            End Sub, messages)

        Assert.True(saved, messages)
        Assert.Empty(ZENMEFEN.TaskFactory.SharedMethods.DeserializeListObject(Of ZENMEFEN.TaskFactory.AdvancedExecuteProcessTask.ProcessStep)(CStr(host.Properties("ProcessSteps").GetValue(host))))
    End Sub

    <Fact>
    Public Sub UpdateBatchEditorKeepsTheSavedMappingWhenARejectedOkIsCancelled()
        Dim componentType = GetType(ZENMEFEN.TaskFactory.UpdateBatchTransform.UpdateBatchTransform)
        Dim package As New Package()
        package.Connections.Add("ADO.NET:SQL").Name = "Target"
        Dim pipe As New MainPipeClass()
        Dim upstream = pipe.ComponentMetaDataCollection.New().OutputCollection.New()
        upstream.OutputColumnCollection.New().Name = "Id"
        Dim component = AddComponent(componentType, pipe)
        Dim input = component.InputCollection(0)
        pipe.PathCollection.New().AttachPathAndPropagateNotifications(upstream, input)
        component.RuntimeConnectionCollection("DestinationConnection").ConnectionManagerID = package.Connections("Target").ID
        component.CustomPropertyCollection("DESTINATION_TABLE_NAME").Value = "dbo.Target"
        Dim destination = input.ExternalMetadataColumnCollection.New()
        destination.Name = "Id"
        Dim vInput = input.GetVirtualInput()
        Dim mapped = component.Instantiate().SetUsageType(input.ID, vInput, vInput.VirtualInputColumnCollection(0).LineageID, DTSUsageType.UT_READONLY)
        mapped.ExternalMetadataColumnID = destination.ID
        For Each setting In {({"DestinationColumn", "Id"}), ({"IsKeyColumn", True})}
            Dim saved = mapped.CustomPropertyCollection.New()
            saved.Name = CStr(setting(0))
            saved.Value = setting(1)
        Next
        Dim editor = EditorFor(componentType)
        editor.Initialize(component, Nothing)
        Dim messages As String = Nothing

        Run(Function() editor.Edit(Nothing, package.Variables, package.Connections),
            Sub(form)
                ' The user clears the only key, clicks OK (refused: no key), then cancels.
                DirectCast(Find(Of DevExpress.XtraGrid.GridControl)(form, "GridControl1").DataSource, List(Of ZENMEFEN.TaskFactory.ColumnMapping)).Single().IsKey = False
                Find(Of DevExpress.XtraEditors.SimpleButton)(form, "btnSave").PerformClick()
                Find(Of DevExpress.XtraEditors.SimpleButton)(form, "btnCancelNew").PerformClick()
            End Sub, messages)

        Assert.Contains("Information:", messages)
        Assert.Equal(destination.ID, input.InputColumnCollection(0).ExternalMetadataColumnID)
        Assert.Equal(True, input.InputColumnCollection(0).CustomPropertyCollection("IsKeyColumn").Value)
    End Sub

End Class
