' Runs a configured list of expression columns in package order to set variables or call generated
' functions, as a control-flow task. Validate stores the runtime services in fields and checks
' each column's variables and connections. Execute first digests the list: it sorts it, picks out
' the row-expression columns and compiles them through ExpressionBaseUtil into mAsm, whose
' messages the mAsm_ handlers forward as package events. ExecuteExpressions then walks the same
' ExpressionColumns list and applies each column's action. On load, ExpressionColumns is rebuilt
' by deserializing the VariableColumns string, so that string is what carries the columns between
' load and run.
Imports Microsoft.SqlServer.Dts.Runtime
Imports ZENMEFEN.ExpressionEngine

Namespace ExpressionTask

    <DtsTask(
     UITypeName:="ZENMEFEN.TaskFactory.ExpressionTask.UI.ExpressionTaskUI, ZENMEFEN.TaskFactory140.UI, Version=1.0.0.0, Culture=neutral, PublicKeyToken=47acf905d0337c39",
     DisplayName:="TF Expression Task",
     TaskType:="DTS100",
     TaskContact:="Expression Task;Contoso Tools, Inc; Task Factory (c) 2009 - 2016 Contoso Tools, Inc; http://www.tools.example;support@tools.example",
     IconResource:="ZENMEFEN.TaskFactory.expression-task-icon.ico")> _
    Public Class ExpressionTask
        Inherits Task
        Implements IDTSComponentPersist

#Region "Private Variables"

        ''' <summary>
        ''' Services are captured in both Validate and Execute so that the helpers and the mAsm
        ''' event handlers can reach them without parameters.
        ''' </summary>
        Private mVariableDispenser As VariableDispenser
        Private mConnections As Connections
        Private mComponentEvents As IDTSComponentEvents

        Private mvarExpressionColumns As List(Of ExpressionColumn)
        Private mVariableColumns As String

        ''' <summary>
        ''' WithEvents lets the Handles clauses below receive messages from whichever generated
        ''' assembly is currently assigned here.
        ''' </summary>
        Private WithEvents mAsm As AsmGen

        ' This will just hold the filtered list of applicable columns
        Private mvarExpressionTaskColumns As New List(Of ExpressionColumn)

#End Region ' Private Variables 

#Region "Public Properties"

        Public Property ExpressionColumns() As List(Of ExpressionColumn)
            Get
                Return mvarExpressionColumns
            End Get
            Set(ByVal value As List(Of ExpressionColumn))
                mvarExpressionColumns = value
            End Set
        End Property

        <TaskProperty()> _
        Public Property VariableColumns() As String
            Get
                Return mVariableColumns
            End Get
            Set(ByVal value As String)
                mVariableColumns = value
            End Set
        End Property

#End Region ' Public Properties

#Region "Validation and Execution"

        Public Overrides Function Validate(ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal variableDispenser As Microsoft.SqlServer.Dts.Runtime.VariableDispenser, ByVal componentEvents As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents, ByVal log As Microsoft.SqlServer.Dts.Runtime.IDTSLogging) As Microsoft.SqlServer.Dts.Runtime.DTSExecResult
            ' Check license
            Licensing.CheckLicense("IsExpressionTaskEnabled")

            mConnections = connections
            mVariableDispenser = variableDispenser
            mComponentEvents = componentEvents

            ' With no column list, the per-column checks are skipped entirely and only base
            ' validation decides the result.
            If Me.ExpressionColumns IsNot Nothing Then

                Dim invalidColumnCount As Integer = 0
                Dim errValidation As String = String.Empty
                For Each c As ExpressionColumn In Me.ExpressionColumns
                    If Not String.IsNullOrEmpty(c.ErrorText) Then
                        ' Error texts stored on columns are only gathered here; they are fired as
                        ' one warning after the loop, and only when no column was counted invalid.
                        errValidation &= c.ErrorText & ControlChars.CrLf
                    End If

                    ' We really only want to validate for bad connections and variables with Transformations (or script)
                    If c.ColumnAction = enumExpressionTaskAction.SetVarFromExpression OrElse _
                                     c.ColumnAction = enumExpressionTaskAction.ExecuteFunction Then
                        Dim missingReference As String = String.Empty
                        ' A column counts as invalid only when the check fails and also names a
                        ' missing reference, so a failure with an empty missingReference is
                        ' ignored.
                        If Not ExpressionBaseUtil.ValidateExpressionColumnForBadConnectionAndVariable(c, _
                                mVariableDispenser, mConnections, mComponentEvents, missingReference) AndAlso _
                           Not String.IsNullOrEmpty(missingReference) Then
                            invalidColumnCount = invalidColumnCount + 1
                        End If
                        ' Skips the variable-existence check below, since these columns were
                        ' already checked for bad connections and variables.
                        Continue For
                    End If

                    ' SetVariableProperty columns skip the existence check, and so does every
                    ' column when no dispenser was supplied.
                    If c.ColumnAction <> enumExpressionTaskAction.SetVariableProperty Then
                        If mVariableDispenser IsNot Nothing Then
                            If Not mVariableDispenser.Contains(c.Name) Then
                                Dim result As Boolean = componentEvents.FireError(0, "ExpressionTask", String.Format("Variable [{0}] not found. Make sure it " _
                                                                                                & "exists in the package or task level variable collection.", c.Name), "", 0)
                                invalidColumnCount = invalidColumnCount + 1
                            End If
                        End If
                    End If
                Next
                ' Trim drops the trailing CrLf left by the last appended error text.
                errValidation = errValidation.Trim()
                If invalidColumnCount > 0 Then
                    ' There are one or more bad expressions on the editor, so stop validation
                    Return DTSExecResult.Failure
                Else
                    If Not String.IsNullOrEmpty(errValidation) Then
                        componentEvents.FireWarning(0, "ExpressionTask", errValidation, "", 0)
                    End If
                End If
            End If

            ' Base validation is reached only when no column was counted invalid.
            If MyBase.Validate(connections, variableDispenser, componentEvents, log) <> DTSExecResult.Success Then
                componentEvents.FireError(0, "ExpressionTask", "Base validation failed", "", 0)
                Return DTSExecResult.Failure
            End If

            Return DTSExecResult.Success
        End Function

        Public Overrides Function Execute(ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal variableDispenser As Microsoft.SqlServer.Dts.Runtime.VariableDispenser, ByVal componentEvents As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents, ByVal log As Microsoft.SqlServer.Dts.Runtime.IDTSLogging, ByVal transaction As Object) As Microsoft.SqlServer.Dts.Runtime.DTSExecResult
            Dim fireAgain As Boolean = False
            mVariableDispenser = variableDispenser
            mConnections = connections
            mComponentEvents = componentEvents

            Try
                componentEvents.FireInformation(0, "ExpressionTask", "Prepare execute ...", String.Empty, 0, fireAgain)

                ' Must run before ExecuteExpressions, because the SetVarFromExpression and
                ' ExecuteFunction cases invoke MethodDelegateNoArgs, which ExecuteExpressions
                ' never sets itself.
                DigestVariableColumnList()

                ExecuteExpressions(connections, variableDispenser, componentEvents)

            Catch ex As Exception
                ' Any exception, including the compile error list that DigestVariableColumnList
                ' throws, ends up as this single error event and a Failure result.
                Dim errMessage As String = SharedMethods.GetException(ex)
                componentEvents.FireError(0, "ExpressionTask", String.Format("Error: {0}", errMessage), "", 0)
                Return DTSExecResult.Failure
            Finally
                ' Runs on success and on failure, so the generated assembly is disposed on both
                ' paths.
                If mAsm IsNot Nothing Then mAsm.Dispose()
            End Try

            Return DTSExecResult.Success
        End Function

#End Region ' Validation and Execution

#Region "Expression Events"

        Private Sub mAsm_OnInformation(ByVal sender As Object, ByVal e As ZENMEFEN.ExpressionEngine.MessageEventArgs) Handles mAsm.OnInformation
            ' Failures while forwarding a message are swallowed so that reporting cannot interrupt
            ' expression execution; the same holds for the warning and error handlers.
            Try
                If mComponentEvents IsNot Nothing Then
                    mComponentEvents.FireInformation(0, "ExpressionTask", e.Message, String.Empty, 0, False)
                End If
            Catch
            End Try
        End Sub

        Private Sub mAsm_OnWarning(ByVal sender As Object, ByVal e As ZENMEFEN.ExpressionEngine.MessageEventArgs) Handles mAsm.OnWarning
            Try
                If mComponentEvents IsNot Nothing Then
                    mComponentEvents.FireWarning(0, "ExpressionTask", e.Message, "", 0)
                End If
            Catch
            End Try
        End Sub

        Private Sub mAsm_OnError(ByVal sender As Object, ByVal e As ZENMEFEN.ExpressionEngine.MessageEventArgs) Handles mAsm.OnError
            Try
                If mComponentEvents IsNot Nothing Then
                    mComponentEvents.FireError(0, "ExpressionTask", e.Message, "", 0)
                End If
            Catch
            End Try
        End Sub

#End Region

#Region "Helper Methods"

        Private Sub DigestVariableColumnList()
            ' An empty or absent list means nothing is compiled and no assembly is created.
            If ExpressionColumns Is Nothing Then Exit Sub
            If ExpressionColumns.Count <= 0 Then Exit Sub

            ExpressionBaseUtil.SortExpressionList(ExpressionColumns)

            ' Cleared so that a repeated Execute does not add the same columns to the filtered
            ' list twice.
            mvarExpressionTaskColumns.Clear()

            If ExpressionTaskColumnsHaveRowExpressions() Then

                For Each c As ExpressionColumn In Me.ExpressionColumns
                    If ExpressionBaseUtil.IsRowExpression(ExpressionMode.ExpressionTask, c) Then

                        If String.IsNullOrEmpty(c.Name) Then
                            ' Unnamed columns get a name from their sort order, e.g. SortOrder 3
                            ' gives "fun3".
                            c.Name = "fun" & CInt(c.SortOrder)
                        End If

                        mvarExpressionTaskColumns.Add(c)

                    End If
                Next

                Dim errList As New ArrayList
                mAsm = ExpressionBaseUtil.GenerateExpressionAssembly(mvarExpressionTaskColumns, _
                         errList, False, Me.mVariableDispenser, _
                         mConnections, False)

                If errList.Count > 0 Then
                    ' All collected compile errors are combined into one exception, which Execute
                    ' catches.
                    Throw New Exception(ExpressionBaseUtil.ErrMsgFromList(errList))
                End If

            End If
        End Sub

        ''' <summary>
        ''' Assumes ExpressionColumns is not Nothing; its only caller has already checked that.
        ''' </summary>
        Private Function ExpressionTaskColumnsHaveRowExpressions() As Boolean
            ' Return true if any Expression Task column is of ExpressionMode.RowExpression

            For Each col As ExpressionColumn In ExpressionColumns
                If ExpressionBaseUtil.IsRowExpression(ExpressionMode.ExpressionTask, col) Then
                    Return True
                End If
            Next
            Return False
        End Function


        Public Sub ExecuteExpressions(ByVal connections As Microsoft.SqlServer.Dts.Runtime.Connections, ByVal variableDispenser As Microsoft.SqlServer.Dts.Runtime.VariableDispenser, ByVal componentEvents As Microsoft.SqlServer.Dts.Runtime.IDTSComponentEvents)
            If Me.ExpressionColumns IsNot Nothing Then
                For Each col As ExpressionColumn In Me.ExpressionColumns

                    ' Long expressions are cut for the log; a 1000-character expression is shown
                    ' as its first 800 characters followed by " ... ".
                    If col.Expression.Length > 800 Then
                        componentEvents.FireInformation(0, "ExpressionTask", String.Format("Executing Action {0} [#{3}]: {1} = {2}", CType(col.ColumnAction, enumExpressionTaskAction).ToString, _
                                        col.Name, col.Expression.Substring(0, 800) & " ... ", col.SortOrder), String.Empty, 0, False)
                    Else
                        componentEvents.FireInformation(0, "ExpressionTask", String.Format("Executing Action {0} [#{3}]: {1} = {2}", CType(col.ColumnAction, enumExpressionTaskAction).ToString, _
                                        col.Name, col.Expression, col.SortOrder), String.Empty, 0, False)
                    End If

                    Dim valResult As Object
                    ' Actions without a case here, such as SetVariableProperty, are logged above
                    ' but change nothing.
                    Select Case CType(col.ColumnAction, enumExpressionTaskAction)
                        Case enumExpressionTaskAction.SetVarFromDirectValue
                            SharedMethods.SetVariable(variableDispenser, col.Name, col.Expression, True)
                        Case enumExpressionTaskAction.ReplacePlaceholder
                            ' Uses the variable's current value as the template, substitutes the
                            ' placeholders it contains and writes the result back to the same
                            ' variable.
                            Dim constructedFunc As String = SharedMethods.ReplaceVariablesInMessage(SharedMethods.GetVariable(variableDispenser, col.Name).ToString(), variableDispenser)
                            SharedMethods.SetVariable(variableDispenser, col.Name, constructedFunc)

                        Case enumExpressionTaskAction.SetVarFromValueAndPlaceholder
                            ' Uses the column's own Expression text as the template instead of the
                            ' variable's current value.
                            Dim constructedFunc As String = SharedMethods.ReplaceVariablesInMessage(col.Expression, variableDispenser)
                            SharedMethods.SetVariable(variableDispenser, col.Name, constructedFunc)
                        Case enumExpressionTaskAction.SetVarFromExpression
                            valResult = col.MethodDelegateNoArgs.Invoke()
                            SharedMethods.SetVariable(variableDispenser, col.Name, valResult, True)
                        Case enumExpressionTaskAction.ExecuteFunction
                            ' The return value is discarded; only the function's side effects
                            ' matter.
                            col.MethodDelegateNoArgs.Invoke()
                    End Select

                Next
            End If
        End Sub

#End Region

#Region "IComponentManagment"

        ' These methods are implemented in order to persist the ExpressionColumns property

        Sub SaveToXML(ByVal doc As Xml.XmlDocument, ByVal events As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.SaveToXML
            Dim node As Xml.XmlElement
            node = PropertyPersister.SaveToXML(Me, doc)
        End Sub

        Sub LoadFromXML(ByVal node As Xml.XmlElement, ByVal events As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.LoadFromXML
            PropertyPersister.LoadFromXML(Me, node, events)

            ' Rebuilt from VariableColumns after the load, so the column list matches whatever
            ' string was restored.
            ExpressionColumns = ExpressionBaseUtil.DeSerializeVariableColumnsFromXml(VariableColumns, ExpressionMode.ExpressionTask)
        End Sub

#End Region ' IComponentManagment

    End Class
End Namespace
