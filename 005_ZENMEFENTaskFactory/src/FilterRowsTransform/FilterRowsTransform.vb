Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper

Namespace FilterRowsTransform
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    <DtsPipelineComponent(DisplayName:="TF Filter Rows Transform", Description:="Filter Rows Transform", UITypeName:=("ZENMEFEN.TaskFactory.FilterRowsTransform.UI.FilterRowsTransformUI" & ((",ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral," & "PublicKeyToken=47acf905d0337c39"))), IconResource:="ZENMEFEN.TaskFactory.filter-rows-icon.ico", CurrentVersion:=1, ComponentType:=ComponentType.Transform)> _
    Public Class FilterRowsTransform
        Inherits ExpressionBaseComponent


        Public Overrides Sub ProvideComponentProperties()
            MyBase.ProvideComponentProperties()
            ComponentMetaData.ContactInfo = "TF Filter Rows Transform;http://www.vendor.example"

            Dim output As IDTSOutput100 = ComponentMetaData.OutputCollection(0)
            output.Name = "Filtered Output"

            'Setup additional custom properties
            Dim outputProperties As IDTSCustomPropertyCollection100
            outputProperties = output.CustomPropertyCollection
            SharedMethods.CreateCustomPropertyInCollection(outputProperties, "LastError", "Last Error Text", String.Empty, String.Empty, False, False)

            outputProperties = output.CustomPropertyCollection
            SharedMethods.CreateCustomPropertyInCollection(outputProperties, "Expression", "Filter Expression", String.Empty, String.Empty, True, True)

            outputProperties = output.CustomPropertyCollection
            SharedMethods.CreateCustomPropertyInCollection(outputProperties, "FriendlyExpression", "Friendly Filter Expression", String.Empty, "", True, False)

            outputProperties = output.CustomPropertyCollection
            SharedMethods.CreateCustomPropertyInCollection(outputProperties, "ExpressionColumn", "The expression object", Nothing, "", True, False)

            'Mark version of component
            Me.SetComponentVersion()

        End Sub

        Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
            Dim currentVersion As Integer = Me.GetComponentVersion
            ' Get the new component metadata, the stored previous version number,  and the current version number. 
            If (Me.ComponentMetaData.Version < currentVersion) Then
                ' The task has not yet been upgraded, so start the upgrade process. 
                If (Me.ComponentMetaData.Version <= 1) Then
                    'notice the first argument "output" instead of "input" and the property name "expression"
                    Me.UpgradeCustomPropertiesForV1(ComponentMetaData.OutputCollection(0).CustomPropertyCollection, "Expression")
                End If

                ' Complete the upgrade. 
                Me.ComponentMetaData.Version = currentVersion
            End If
        End Sub

        Public Overrides Sub PreExecute()

            MyBase.PreExecute()

        End Sub

        Public Overrides Function Validate() As DTSValidationStatus
            'Check the license before running this component
            Licensing.CheckLicense("IsFilterRowsTransformEnabled")
            Return MyBase.Validate()

        End Function
        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)
            MyBase.ProcessInput(inputID, buffer)
        End Sub

        Public Overrides Sub DeleteOutput(ByVal outputID As Integer)
            Dim output As IDTSOutput100 = Me.ComponentMetaData.OutputCollection.GetObjectByID(outputID)
            Dim dr As IDTSCustomProperty100 = Nothing

            Try
                dr = output.CustomPropertyCollection("IsDefaultOutput")
            Catch
            End Try
            If dr IsNot Nothing Then
                Throw New Exception("Cannot delete the default output")
            End If


            MyBase.DeleteOutput(outputID)
        End Sub

        Public Overrides ReadOnly Property ExpressionMode() As ExpressionMode
            Get
                Return ZENMEFEN.TaskFactory.ExpressionMode.FilterRows
            End Get
        End Property
    End Class

End Namespace
