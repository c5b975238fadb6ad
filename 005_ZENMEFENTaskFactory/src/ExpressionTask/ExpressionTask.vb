' An SSIS control-flow task runs an ordered list of expression columns, each of which either sets
' a variable or runs a compiled expression. LoadFromXML restores the persisted VariableColumns
' text and rebuilds ExpressionColumns from it. Validate checks each column's variables and
' connections. Execute first calls PrepareForExecution, which sorts the columns and compiles the
' row expressions into mAsm, then calls ExecuteExpressions, which runs every column in sorted
' order. The variable dispenser, connections and events captured by Validate and Execute are
' shared with the compile step and the mAsm event handlers, which forward engine messages to the
' run's event sink.
Imports ZENMEFEN.ExpressionEngine
Imports GarbeNix.TaskFactory.Framework.Core.Shared

Imports Microsoft.SqlServer.Dts.Runtime
Namespace ExpressionTask

''' <summary>
''' Registers the task with the SSIS designer, using the icon, UI type and task type constants.
''' </summary>
<DtsTask(DisplayName:="TF Expression Task", IconResource:=Constants.ICON_FILE, _
 UITypeName:=Constants.PROPERTY_FILE_UI_DESCRIPTION, _
 TaskContact:="Expression Task;Example Software, Inc; Task Factory (c) 2009 - 2016 Example Software, Inc; http://www.example-software.example;support@example-software.example", _
 TaskType:=Constants.TASK_TYPE)> _
    Public Class ExpressionTask
    Inherits Microsoft.SqlServer.Dts.Runtime.Task
    Implements IDTSComponentPersist
    ''' <summary>
    ''' These three fields hold the objects from the most recent Validate or Execute call. The mAsm
    ''' handlers and the compile step read them.
    ''' </summary>
    Private _mVariables As VariableDispenser
    Private _mConnections As Connections
    Private _mEvents As IDTSComponentEvents

    ''' <summary>
    ''' Rebuilt from VariableColumns in LoadFromXML. VariableColumns is the persisted form marked
    ''' with TaskProperty.
    ''' </summary>
    Private _ExpressionColumns As List(Of ExpressionColumn)
    Private _VariableColumns As String

#Region " Properties "
    ''' <summary>
    ''' Container for the expression columns
    ''' </summary>
    Property ExpressionColumns() As List(Of ExpressionColumn)
        Get
            Return _ExpressionColumns
        End Get
        Set(value As List(Of ExpressionColumn))
            _ExpressionColumns = value
        End Set
    End Property

    ''' <summary>
    ''' Tracking variable for the expression container
    ''' </summary>
    <TaskProperty()>
    Public Property VariableColumns() As String
        Get
            Return _VariableColumns
        End Get
        Set(Value As String)
            _VariableColumns = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Validation of the task
    ''' </summary>
    ''' <param name="connections">The array of connections.</param>
    ''' <param name="variableDispenser">The container of variables.</param>
    Public Overrides Function Validate(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents, log As IDTSLogging) As DTSExecResult
        Licensing.CheckLicense("IsExpressionTaskEnabled")

        _mConnections = connections
        _mVariables = variableDispenser
        _mEvents = componentEvents

        ' With no columns loaded, the column checks are skipped and only the base validation runs.
        If ExpressionColumns IsNot Nothing Then
            Dim iCounter As Integer = 0
            Dim strWarning As String = String.Empty
            For Each colExpr As ExpressionColumn In ExpressionColumns
                ' Column error texts are gathered into one warning, one line per column. That
                ' warning is only fired when no column counted as a failure.
                If Not String.IsNullOrEmpty(colExpr.ErrorText) Then
                    strWarning += colExpr.ErrorText + vbCrLf
                End If

                ' These two actions run compiled code, so the columns are checked for variables
                ' and connections they reference but cannot find. A column counts as failed only
                ' when the check returns False and also reports missing names.
                If colExpr.ColumnAction = enumExpressionTaskAction.ExecuteFunction OrElse _
                    colExpr.ColumnAction = enumExpressionTaskAction.SetVarFromExpression Then
                    Dim missingList As String = String.Empty

                    Dim rc As Boolean = ExpressionBaseUtil.ValidateExpressionColumnForBadConnectionAndVariable(colExpr, _mVariables, _mConnections, _mEvents, missingList)

                    If Not rc AndAlso Not String.IsNullOrEmpty(missingList) Then
                        iCounter += 1
                    End If

                ElseIf colExpr.ColumnAction <> enumExpressionTaskAction.SetVarFromValueAndPlaceholder AndAlso _mVariables IsNot Nothing AndAlso Not _mVariables.Contains(colExpr.Name) Then
                    componentEvents.FireError(0, "ExpressionTask", String.Format("Variable [{0}] not found. Make sure it exists in the package or task level variable collection.", colExpr.Name), "", 0)
                    iCounter += 1
                End If
            Next

            strWarning = strWarning.Trim()

            ' Any failure returns before the warning is fired. For example, with one column that
            ' has ErrorText and another naming a missing variable, only the error is reported.
            If iCounter > 0 Then
                Return DTSExecResult.Failure
            End If

            If Not String.IsNullOrEmpty(strWarning) Then
                componentEvents.FireWarning(0, "ExpressionTask", strWarning, "", 0)
            End If
        End If

        Dim baseResult As DTSExecResult = MyBase.Validate(connections, variableDispenser, componentEvents, log)
        If baseResult <> DTSExecResult.Success Then
            componentEvents.FireError(0, "ExpressionTask", "Base validation failed", "", 0)
            Return DTSExecResult.Failure
        End If

        Return DTSExecResult.Success
    End Function

    Public Overrides Function Execute(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents, log As IDTSLogging, transaction As Object) As DTSExecResult
        Dim fireAgain As Boolean = False

        ' Stored again here so the compile step and the event handlers use this run's objects, not
        ' the ones from validation.
        _mVariables = variableDispenser
        _mConnections = connections
        _mEvents = componentEvents

        Try
            componentEvents.FireInformation(0, "ExpressionTask", "Prepare execute ...", String.Empty, 0, fireAgain)

            ' Must come before ExecuteExpressions, because SetVarFromExpression and
            ' ExecuteFunction invoke MethodDelegateNoArgs. A compile error is thrown here and
            ' reported by the Catch below.
            PrepareForExecution()

            ExecuteExpressions(connections, variableDispenser, componentEvents)
        Catch ex As Exception
            Dim errorMessage As String = SharedMethods.GetException(ex)
            componentEvents.FireError(0, "ExpressionTask", String.Format("Error: {0}", errorMessage), "", 0)
            Return DTSExecResult.Failure
        Finally
            ' The Finally runs on success and on failure alike, so mAsm is disposed either way. It
            ' is Nothing when no compile happened in this instance.
            If mAsm IsNot Nothing Then
                mAsm.Dispose()
            End If
        End Try

        Return DTSExecResult.Success
    End Function

#Region " Helper Methods "

    Sub New()
    End Sub

    ''' <summary>
    ''' Declared WithEvents, so the Handles clauses below attach automatically whenever mAsm is
    ''' assigned.
    ''' </summary>
    Private WithEvents mAsm As AsmGen
    Private Sub mAsm_OnInformation(ByVal sender As Object, ByVal e As ExpressionEngine.MessageEventArgs) Handles mAsm.OnInformation
        ' Each handler swallows its own exceptions and skips reporting when no event sink was
        ' captured, so a failed report cannot stop compilation or execution.
        Try

            If _mEvents IsNot Nothing Then
                _mEvents.FireInformation(0, "ExpressionTask", e.Message, String.Empty, 0, False)
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub mAsm_OnWarning(ByVal sender As Object, ByVal e As ExpressionEngine.MessageEventArgs) Handles mAsm.OnWarning
        Try

            If _mEvents IsNot Nothing Then
                _mEvents.FireWarning(0, "ExpressionTask", e.Message, "", 0)
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub mAsm_OnError(ByVal sender As Object, ByVal e As ExpressionEngine.MessageEventArgs) Handles mAsm.OnError
        Try

            If _mEvents IsNot Nothing Then
                _mEvents.FireError(0, "ExpressionTask", e.Message, "", 0)
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Reused across runs and cleared in each prepare, so it only holds this run's row expressions.
    ''' </summary>
    Private exprListOnlyExpressions As New List(Of ExpressionColumn)

    ''' <summary>
    ''' Prepares the task for execution, creating delegates, etc.
    ''' </summary>
    Private Sub PrepareForExecution()
        If ExpressionColumns IsNot Nothing AndAlso ExpressionColumns.Count > 0 Then
            ' Sorts ExpressionColumns in place, and that sorted order is the order
            ' ExecuteExpressions later follows.
            ExpressionBaseUtil.SortExpressionList(ExpressionColumns)

            exprListOnlyExpressions.Clear()
            If HasExpressionColumn() Then
                For Each ec As TaskFactory.ExpressionTask.ExpressionColumn In ExpressionColumns
                    If ExpressionBaseUtil.IsRowExpression(ExpressionMode.ExpressionTask, ec) Then
                        ' An unnamed row expression gets a generated name that is stored on the
                        ' column itself. For example, a SortOrder of 3 gives "fun3".
                        If String.IsNullOrEmpty(ec.Name) Then
                            ec.Name = "fun" & CInt(ec.SortOrder)
                        End If
                        exprListOnlyExpressions.Add(ec)
                    End If
                Next

                Dim errlist As New ArrayList
                ' Compile errors are collected in errlist. Any entry turns into one exception
                ' carrying the combined message.
                mAsm = ExpressionBaseUtil.GenerateExpressionAssembly(exprListOnlyExpressions, errlist, False, _mVariables, _mConnections, False)
                If errlist.Count > 0 Then
                    Throw New Exception(ExpressionBaseUtil.ErrMsgFromList(errlist))
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Check to see if there is something to do in ExpressionTask input 
    ''' </summary>
    Private Function HasExpressionColumn() As Boolean
        ' Stops at the first row expression, so the compile step runs only when there is at least
        ' one.
        For Each ec As TaskFactory.ExpressionTask.ExpressionColumn In ExpressionColumns
            If ExpressionBaseUtil.IsRowExpression(ExpressionMode.ExpressionTask, ec) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Executes the expression delegates, etc.
    ''' </summary>
    ''' <remarks>
    ''' The expressions will be executed in the 'SortOrder' rather than their lineup order in previous versions.  
    ''' Thus, if the user doesn't sort the columns and just sets every expression's 'SortOrder' to 1, 
    ''' then the expressions will be executed in the order of columns (lineup order)
    ''' </remarks>
    Public Sub ExecuteExpressions(connections As Connections, variableDispenser As VariableDispenser, componentEvents As IDTSComponentEvents)
        If ExpressionColumns IsNot Nothing Then
            For Each ec As TaskFactory.ExpressionTask.ExpressionColumn In Me.ExpressionColumns
                Dim result As Object
                Dim fire As Boolean = False

                ' Expression text longer than 800 characters is logged as its first 800 characters
                ' followed by " ... ". The column's SortOrder fills the {3} slot.
                If ec.Expression.Length > 800 Then
                    componentEvents.FireInformation(0, "ExpressionTask", String.Format("Executing Action {0} [#{3}]: {1} = {2}", CType(ec.ColumnAction, enumExpressionTaskAction).ToString(), ec.Name, ec.Expression.Substring(0, 800) & " ... ", ec.SortOrder), String.Empty, 0, fire)
                Else
                    componentEvents.FireInformation(0, "ExpressionTask", String.Format("Executing Action {0} [#{3}]: {1} = {2}", CType(ec.ColumnAction, enumExpressionTaskAction).ToString(), ec.Name, ec.Expression, ec.SortOrder), String.Empty, 0, fire)
                End If

                ' Action values not listed below match no Case and do nothing.
                Dim enumTaskAction As enumExpressionTaskAction = CType(ec.ColumnAction, enumExpressionTaskAction)

                Select Case enumTaskAction
                    Case enumExpressionTaskAction.SetVarFromDirectValue
                        '' sets the variable directly with the expression value
                        SharedMethods.SetVariable(variableDispenser, ec.Name, ec.Expression, True)

                    Case enumExpressionTaskAction.ReplacePlaceholder
                        '' replaces the variable with whatever contained
                        '' in the variable
                        Dim value As String = SharedMethods.ReplaceVariablesInMessage(SharedMethods.GetVariable(variableDispenser, ec.Name).ToString(), variableDispenser)
                        SharedMethods.SetVariable(variableDispenser, ec.Name, value)

                    Case enumExpressionTaskAction.SetVarFromValueAndPlaceholder

                        ' Unlike ReplacePlaceholder, the source here is the column's own
                        ' expression text, not the variable's current value.
                        Dim strValue As String = SharedMethods.ReplaceVariablesInMessage(ec.Expression, variableDispenser)

                        '' replaces the variable with whatever contained
                        '' in the variable
                        SharedMethods.SetVariable(variableDispenser, ec.Name, strValue)

                    Case enumExpressionTaskAction.SetVarFromExpression
                        ' The delegate is called with no arguments, and its return value is
                        ' written to the variable named by the column.
                        result = ec.MethodDelegateNoArgs.Invoke()
                        SharedMethods.SetVariable(variableDispenser, ec.Name, result, True)

                    Case enumExpressionTaskAction.ExecuteFunction
                        ' The return value is discarded, so only the function's side effects
                        ' matter.
                        ec.MethodDelegateNoArgs.Invoke()

                End Select
            Next
        End If
    End Sub

#End Region

#Region "IDTSComponentPersist Members"
    Private Sub SaveToXML(doc As System.Xml.XmlDocument, infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.SaveToXML
        TaskFactory.PropertyPersister.SaveToXML(Me, doc)
    End Sub

    Private Sub LoadFromXML(node As System.Xml.XmlElement, infoEvents As Microsoft.SqlServer.Dts.Runtime.IDTSInfoEvents) Implements Microsoft.SqlServer.Dts.Runtime.IDTSComponentPersist.LoadFromXML
        ' DeSerializeVariableColumnsFromXml reads VariableColumns, so it must run after the
        ' persister has loaded the properties.
        TaskFactory.PropertyPersister.LoadFromXML(Me, node, infoEvents)
        ExpressionColumns = ExpressionBaseUtil.DeSerializeVariableColumnsFromXml(VariableColumns, ExpressionMode.ExpressionTask)
    End Sub

#End Region

End Class
End Namespace
