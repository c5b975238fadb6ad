''' <summary>
''' Does the designer's part for the Email Source component and the Email Source Delete Message task: opens
''' each editor over a package that holds an IMAP mail connection, acts as the user does and reads what the
''' component or task now holds.
''' </summary>
Public Class EmailSourceEditorTests

    ''' <summary>The designer's services: the package's connections and variables.</summary>
    Private NotInheritable Class Services
        Implements IServiceProvider
        Private ReadOnly _connections As Microsoft.SqlServer.Dts.Runtime.Design.DtsConnectionService
        Public Sub New(ByVal package As Package)
            _connections = New Microsoft.SqlServer.Dts.Runtime.Design.DtsConnectionService(package.Connections)
        End Sub
        Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
            If serviceType Is GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsConnectionService) Then Return _connections
            If serviceType Is GetType(Microsoft.SqlServer.Dts.Runtime.Design.IDtsVariableService) Then Return New Microsoft.SqlServer.Dts.Runtime.Design.DtsVariableService()
            Return Nothing
        End Function
    End Class

    ''' <summary>A package with one IMAP mail connection named "Mail".</summary>
    Private Shared Function PackageWithMailConnection() As Package
        Dim package As New Package()
        Dim mail = package.Connections.Add("EmailConnectionManager")
        mail.Name = "Mail"
        DirectCast(mail.InnerObject, ZENMEFEN.TaskFactory.EmailConnectionManager.EmailConnectionManager).MailAccountType = ZENMEFEN.TaskFactory.Enums.MailAccountTypeEnum.IMAP__For_Reading_Emails
        Return package
    End Function

    ''' <summary>
    ''' Shows the editor modally and, once no other box is open, lets the user's part run on it; returns what
    ''' showing it returns and the texts of any box that came up (closed so that the test never hangs). The
    ''' editor is the first form of editorType that opens (a BaseForm unless told).
    ''' </summary>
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
                    If editorForm IsNot Nothing AndAlso Not acted AndAlso Not othersOpen Then
                        acted = True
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

    ''' <summary>Picks an item in the drop-down list of a combo box, as a click of the user does.</summary>
    Private Shared Sub PickInList(ByVal edit As DevExpress.XtraEditors.ComboBoxEdit, ByVal item As String)
        Dim list = edit.Controls.OfType(Of ComboBox)().Single()
        list.SelectedIndex = list.Items.IndexOf(item)
    End Sub

    <Fact>
    Public Sub EmailSourceEditorShowsTheSavedConnectionAndSavesItAgain()
        Dim package = PackageWithMailConnection()
        Dim mail = package.Connections("Mail")
        Dim pipe As New MainPipeClass()
        Dim component = pipe.ComponentMetaDataCollection.New()
        component.ComponentClassID = GetType(ZENMEFEN.TaskFactory.EmailSource.EmailSourceAdapter).AssemblyQualifiedName
        component.Instantiate().ProvideComponentProperties()
        component.RuntimeConnectionCollection("EmailConnection").ConnectionManagerID = mail.ID
        Dim editor As New ZENMEFEN.TaskFactory.EmailSource.UI.EmailSourceUI()
        editor.Initialize(component, New Services(package))
        Dim messages As String = Nothing
        Dim shown As Object = Nothing

        Dim saved = Run(Function() editor.Edit(Nothing, package.Variables, package.Connections),
            Sub(form)
                shown = Find(Of DevExpress.XtraEditors.ComboBoxEdit)(form, "EmailConnectionManagerComboBox").SelectedItem
                Find(Of Button)(form, "SaveButton").PerformClick()
            End Sub, messages)

        Assert.Equal("Mail", shown)
        Assert.True(saved, messages)
        Assert.Equal(mail.ID, component.RuntimeConnectionCollection("EmailConnection").ConnectionManagerID)
    End Sub

    <Fact>
    Public Sub DeleteMessageEditorCreatesTheMessageIdsVariableInTheTaskAndSavesIt()
        Dim package = PackageWithMailConnection()
        Dim host = DirectCast(package.Executables.Add(GetType(ZENMEFEN.TaskFactory.EmailSourceDeleteMessageTask.EmailSourceDeleteMessageTask).AssemblyQualifiedName), TaskHost)
        Dim editor As New ZENMEFEN.TaskFactory.EmailSourceDeleteMessageTask.UI.EmailSourceDeleteMessageTaskUI()
        editor.Initialize(host, New Services(package))
        Dim messages As String = Nothing

        Dim saved = Run(Function() DirectCast(editor.GetView(), Form).ShowDialog() = DialogResult.OK,
            Sub(form)
                Find(Of DevExpress.XtraEditors.ComboBoxEdit)(form, "EmailConnectionManagerComboBox").SelectedItem = "Mail"
                ' Picked in the list as the user does, the create entry creates the variable and selects it.
                PickInList(Find(Of DevExpress.XtraEditors.ComboBoxEdit)(form, "MessageIdsVariableComboBox"), "<Create New Variable...>")
                Find(Of Button)(form, "OKButton").PerformClick()
            End Sub, messages)

        Assert.True(saved, messages)
        Assert.True(host.Variables.Contains("Messages"), messages)
        Assert.Equal("Mail", host.Properties("MailConnection").GetValue(host))
        Assert.Equal("User::Messages", host.Properties("MessageIDsVariable").GetValue(host))
    End Sub

End Class
