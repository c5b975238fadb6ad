' Registers a conditional split transform whose row routing is done by ExpressionBaseComponent in
' ConditionalSplit mode. At creation it renames the base's first output to "Default Output" and
' tags it with LastError, EvaluationOrder and IsDefaultOutput properties, then adds a
' component-wide SendRowsToAllMatchingOutputs switch that defaults to False. Validation is a
' license check followed by base validation. Upgrades bring older stored metadata up to
' CurrentVersion 2, and DeleteOutput keeps the tagged output from being removed.
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports System.ComponentModel

Namespace AdvancedConditionalSplitTransform

    <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
        <DtsPipelineComponentAttribute( _
        DisplayName:="TF Advanced Conditional Split Transform", _
            Description:="Advanced Conditional Split Transform", _
            UITypeName:="ZENMEFEN.TaskFactory.AdvancedConditionalSplitTransform.UI.AdvancedConditionalSplitUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", _
            IconResource:="ZENMEFEN.TaskFactory.conditional-split-icon.ico", _
            CurrentVersion:=2, _
            ComponentType:=ComponentType.Transform)> _
        Public Class AdvancedConditionalSplitTransform
        Inherits ExpressionBaseComponent

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Sub ProvideComponentProperties()
            MyBase.ProvideComponentProperties()
            Me.ComponentMetaData.ContactInfo = "TF Advanced Conditional Split Transform" & ";" & "http://www.garbenix.com"

            ' Index 0 presumes the base call above has already created an output, so this must
            ' stay after it.
            Dim output As IDTSOutput100 = Me.ComponentMetaData.OutputCollection(0)
            output.Name = "Default Output"

            Dim properties As IDTSCustomPropertyCollection100 = output.CustomPropertyCollection
            SharedMethods.CreateCustomPropertyInCollection(properties, "LastError", "Last Error Text", String.Empty, "", True, False)

            properties = output.CustomPropertyCollection
            SharedMethods.CreateCustomPropertyInCollection(properties, "EvaluationOrder", "Evaluation Order", 999, "", True, False)

            properties = output.CustomPropertyCollection
            SharedMethods.CreateCustomPropertyInCollection(properties, "IsDefaultOutput", "Is The Default Output", True, "", True, False)

            properties = Me.ComponentMetaData.CustomPropertyCollection
            ' Defaults to False, so by the property's own description a row goes only to the first
            ' output whose condition matches.
            SharedMethods.CreateCustomPropertyInCollection(properties, "SendRowsToAllMatchingOutputs", "Setting this to true will send a row to each output where the condition is met, instead of the sending the row to only the first output where the condition is met.", False, "", True, False)
        End Sub

        ''' <summary>
        ''' Runs only when the stored Version is below GetComponentVersion, and its two steps add
        ''' up. Versions up to 1 get every output's Expression value rewritten, and versions up to 2
        ''' get the SendRowsToAllMatchingOutputs property added. For example, with
        ''' GetComponentVersion returning 2, a version 1 component goes through both steps and is
        ''' stamped 2, while a version 2 component is not touched.
        ''' </summary>
        Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
            Dim ver As Integer = GetComponentVersion()
            If Me.ComponentMetaData.Version < ver Then
                ' when migrating from version 0 to 1, we need to add the ValueType to the members in the Values string for custom properties
                If Me.ComponentMetaData.Version <= 1 Then
                    For Each outputCollection As IDTSOutput100 In Me.ComponentMetaData.OutputCollection
                        ' Expressions are upgraded on the outputs here, not on columns; the
                        ' default output also passes this test because it carries custom
                        ' properties.
                        If outputCollection.CustomPropertyCollection.Count > 0 Then
                            Me.UpgradeCustomPropertiesForV1(outputCollection.CustomPropertyCollection, "Expression")
                        End If
                    Next
                End If


                If Me.ComponentMetaData.Version <= 2 Then
                    Dim properties As IDTSCustomPropertyCollection100 = Me.ComponentMetaData.CustomPropertyCollection
                    SharedMethods.CreateCustomPropertyInCollection(properties, "SendRowsToAllMatchingOutputs", "Setting this to true will send a row to each output where the condition is met, instead of the sending the row to only the first output where the condition is met.", False, "", True, False)
                End If

                Me.ComponentMetaData.Version = ver
            End If
        End Sub


        Public Overrides Sub PreExecute()
            MyBase.PreExecute()
        End Sub

        Public Overrides Function Validate() As Wrapper.DTSValidationStatus
            Licensing.CheckLicense("IsAdvancedConditionalSplitEnabled")
            Return MyBase.Validate()
        End Function

        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer)
            MyBase.ProcessInput(inputID, buffer)
        End Sub

        'Can't delete the default output
        Public Overrides Sub DeleteOutput(ByVal outputID As Integer)
            ' Looking up IsDefaultOutput by name throws when the output lacks that property, and
            ' the empty Catch turns this into Nothing, which marks an ordinary, deletable output.
            ' Only the property's presence is tested, not its value, so any output carrying it is
            ' refused with an exception.
            Dim output As IDTSOutput100 = Me.ComponentMetaData.OutputCollection.GetObjectByID(outputID)
            Dim customProperty As IDTSCustomProperty100 = Nothing
            Try
                customProperty = output.CustomPropertyCollection.Item("IsDefaultOutput")
            Catch ex As Exception
            End Try
            If Not customProperty Is Nothing Then
                Throw New Exception("Cannot delete the default output")
            Else
                MyBase.DeleteOutput(outputID)
            End If
        End Sub

        Public Overrides ReadOnly Property ExpressionMode() As ExpressionMode
            Get
                Return ExpressionMode.ConditionalSplit
            End Get
        End Property
    End Class
End Namespace
