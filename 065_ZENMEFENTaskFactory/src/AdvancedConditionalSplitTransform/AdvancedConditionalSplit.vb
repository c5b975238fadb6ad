' Registers a conditional split transform whose routing is done by ExpressionBaseComponent in
' ConditionalSplit mode. Setup names the first output Default Output and tags it with LastError,
' EvaluationOrder and IsDefaultOutput properties. It also adds a component-level
' SendRowsToAllMatchingOutputs switch that defaults to False. DeleteOutput relies on the
' IsDefaultOutput tag to refuse removal of that output. PerformUpgrade converts older Expression
' properties and adds the switch to metadata saved before version 2.
#Region " Namespaces "
Imports System.ComponentModel
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline


#End Region
Namespace AdvancedConditionalSplitTransform
    <EditorBrowsable(EditorBrowsableState.Never)> _
    <DtsPipelineComponent(DisplayName:="TF Advanced Conditional Split Transform", _
            Description:="Advanced Conditional Split Transform", _
            ComponentType:=Microsoft.SqlServer.Dts.Pipeline.ComponentType.Transform, _
            IconResource:="ZENMEFEN.TaskFactory.conditional-split-icon.ico", _
            UITypeName:="ZENMEFEN.TaskFactory.AdvancedConditionalSplitTransform.UI.AdvancedConditionalSplitUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", _
            CurrentVersion:=2)> _
    Public Class AdvancedConditionalSplitTransform

        Inherits ExpressionBaseComponent

#Region " New "
        Public Sub New()
            MyBase.New()
        End Sub
#End Region

#Region " Initialize "


        ''' <summary>
        ''' Assumes the base call has created at least one output, since index 0 is taken without a
        ''' check. That output gets EvaluationOrder 999 and the only IsDefaultOutput property this
        ''' file creates.
        ''' </summary>
        Public Overrides Sub ProvideComponentProperties()
            MyBase.ProvideComponentProperties()

            ComponentMetaData.ContactInfo = "TF Advanced Conditional Split Transform;http://www.garbenix.com"
            'Define the Default Output as well
            Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection(0)
            output.Name = "Default Output"
            SharedMethods.CreateCustomPropertyInCollection(output.CustomPropertyCollection, "LastError", "Last Error Text", String.Empty, "", True, False)
            SharedMethods.CreateCustomPropertyInCollection(output.CustomPropertyCollection, "EvaluationOrder", "Evaluation Order", 999, "", True, False)
            SharedMethods.CreateCustomPropertyInCollection(output.CustomPropertyCollection, "IsDefaultOutput", "Is The Default Output", True, "", True, False)

            'Setting this to true will send a row to each output where the condition is met, instead of the sending the row to only the first output where the condition is met.
            SharedMethods.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "SendRowsToAllMatchingOutputs", "Setting this to true will send a row to each output where the condition is met, instead of the sending the row to only the first output where the condition is met.", False, "", True, False)

        End Sub

        ''' <summary>
        ''' With CurrentVersion 2, metadata saved as version 1 runs both steps and is stamped 2,
        ''' while metadata saved as 2 skips everything.
        ''' </summary>
        Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
            Dim compVersion As Integer = Me.GetComponentVersion
            If Me.ComponentMetaData.Version < compVersion Then
                If Me.ComponentMetaData.Version <= 1 Then 'Upgrade the properties for Expression
                    For Each output As IDTSOutput100 In Me.ComponentMetaData.OutputCollection
                        ' Only outputs that carry custom properties can hold an Expression to
                        ' convert, so an output with none is skipped.
                        If output.CustomPropertyCollection.Count > 0 Then
                            UpgradeCustomPropertiesForV1(output.CustomPropertyCollection, "Expression")
                        End If

                    Next
                End If

                ' New components already get this property in ProvideComponentProperties. This
                ' step adds it to metadata saved before version 2, which never had it.
                If Me.ComponentMetaData.Version <= 2 Then
                    'Setting this to true will send a row to each output where the condition is met, instead of the sending the row to only the first output where the condition is met.
                    SharedMethods.CreateCustomPropertyInCollection(ComponentMetaData.CustomPropertyCollection, "SendRowsToAllMatchingOutputs", "Setting this to true will send a row to each output where the condition is met, instead of the sending the row to only the first output where the condition is met.", False, "", True, False)
                End If

                Me.ComponentMetaData.Version = compVersion
            End If

        End Sub

        Public Overrides Sub PreExecute()
            MyBase.PreExecute()
        End Sub

        ''' <summary>
        ''' The license check runs first, then the base result is returned unchanged, with no checks
        ''' of its own.
        ''' </summary>
        Public Overrides Function Validate() As DTSValidationStatus
            'Check for enterprise License
            Licensing.CheckLicense("IsAdvancedConditionalSplitEnabled")

            Return MyBase.Validate()
        End Function
#End Region

        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)
            MyBase.ProcessInput(inputID, buffer)
        End Sub

        ''' <summary>
        ''' Reading a missing property by name throws, which is caught and leaves prop Nothing. Any
        ''' output that has an IsDefaultOutput property is refused whether its value is True or
        ''' False, and every other output goes on to the base deletion.
        ''' </summary>
        Public Overrides Sub DeleteOutput(ByVal outputID As Integer)
            'Prevent deletion of the default output
            Dim output As IDTSOutput100 = Me.ComponentMetaData.OutputCollection.GetObjectByID(outputID)
            Dim prop As IDTSCustomProperty100 = Nothing
            Try
                prop = output.CustomPropertyCollection("IsDefaultOutput")
            Catch ex As Exception
                'Do Nothing, we just want to prevent the user from deleting them.
            End Try
            If prop IsNot Nothing Then
                Throw New Exception("Cannot delete the default output")
            End If

            MyBase.DeleteOutput(outputID)
        End Sub


#Region " Properties "
        ''' <summary>
        ''' Selects the conditional-split behavior of the shared base component.
        ''' </summary>
        Public Overrides ReadOnly Property ExpressionMode() As ExpressionMode
            Get
                Return ExpressionMode.ConditionalSplit
            End Get
        End Property

#End Region


    End Class

    ''' <summary>
    ''' Repeats the UI type name and icon resource from the class attribute, so both must be edited
    ''' together.
    ''' </summary>
    Public Class Constants
        Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.AdvancedConditionalSplitTransform.UI.AdvancedConditionalSplitUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
        Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.conditional-split-icon.ico"
    End Class

End Namespace
