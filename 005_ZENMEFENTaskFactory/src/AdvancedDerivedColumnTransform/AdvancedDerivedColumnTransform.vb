' Registers a derived column transform that leaves expression evaluation to
' ExpressionBaseComponent in DerivedColumn mode. On creation it adds a VariableColumns custom
' property with an empty value. Validation is a license check followed by base validation. Upgrade
' rewrites the stored VariableColumns value and the Expression values on output and input columns
' for components saved at metadata version 1 or lower.
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Runtime.Wrapper
Imports System.ComponentModel

Namespace AdvancedDerivedColumnTransform

    <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    <DtsPipelineComponentAttribute( _
    DisplayName:="TF Advanced Derived Column Transform", _
    Description:="Advanced Derived Column Transform", _
    UITypeName:="ZENMEFEN.TaskFactory.AdvancedDerivedColumnTransform.UI.AdvancedDerivedColumnUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", _
    IconResource:="ZENMEFEN.TaskFactory.advanced-derived-column.ico", _
    CurrentVersion:=1, _
        ComponentType:=ComponentType.Transform)> _
    Public Class AdvancedDerivedColumnTransform
        Inherits ExpressionBaseComponent

        Public Sub New()
            MyBase.New()
        End Sub
        Public Overrides Sub ReinitializeMetaData()
            MyBase.ReinitializeMetaData()
        End Sub
        Public Overrides Sub ProvideComponentProperties()
            MyBase.ProvideComponentProperties()
            Me.ComponentMetaData.ContactInfo = "TF Advanced Derived Column Transform" & ";" & "http://www.garbenix.com"
            CreateCustomProperties()
        End Sub
        ''' <summary>
        ''' Unlike the aggregator, this appends without checking for an existing property, so a
        ''' second call leaves two properties named VariableColumns.
        ''' </summary>
        Public Sub CreateCustomProperties()
            ' We need a VariableColumns property that the task factory will populate
            ' during pre execute with variables that exist on the package. We have to 
            ' know the IDs of the variables as well.
            Dim variablecolumns As IDTSCustomProperty100
            variablecolumns = Me.ComponentMetaData.CustomPropertyCollection.New()
            variablecolumns.Name = "VariableColumns"
            variablecolumns.Value = ""
            ' ContainsID flags the stored value as holding object IDs.
            variablecolumns.ContainsID = True
        End Sub

        Public Overrides Sub PreExecute()
            MyBase.PreExecute()
        End Sub
        ''' <summary>
        ''' The rewrite runs only when the stored Version is below GetComponentVersion and is at
        ''' most 1. It reaches VariableColumns, every output column's Expression and every input
        ''' column's Expression, and skips columns without custom properties. The Version assignment
        ''' sits outside the If, so it runs on every call: a stored Version equal to
        ''' GetComponentVersion is rewritten with the same number, and a higher one is set back
        ''' down.
        ''' </summary>
        Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
            Dim ver As Integer = GetComponentVersion()
            If Me.ComponentMetaData.Version < ver Then
                ' when migrating from the version 0 raw 729 to version 1, we need to add the ValueType to the members in the Values string for custom properties
                If Me.ComponentMetaData.Version <= 1 Then
                    Me.UpgradeCustomPropertiesForV1(Me.ComponentMetaData.CustomPropertyCollection, "VariableColumns")
                    For Each outputCollection As IDTSOutput100 In Me.ComponentMetaData.OutputCollection
                        For Each outputColumn As IDTSOutputColumn100 In outputCollection.OutputColumnCollection
                            If outputColumn.CustomPropertyCollection.Count > 0 Then
                                Me.UpgradeCustomPropertiesForV1(outputColumn.CustomPropertyCollection, "Expression")
                            End If
                        Next
                    Next

                    ' loop through the inputs so we can upgrade
                    For Each inputCollection As IDTSInput100 In Me.ComponentMetaData.InputCollection
                        For Each inputColumn As IDTSInputColumn100 In inputCollection.InputColumnCollection
                            If inputColumn.CustomPropertyCollection.Count > 0 Then
                                Me.UpgradeCustomPropertiesForV1(inputColumn.CustomPropertyCollection, "Expression")
                            End If
                        Next
                    Next
                End If
            End If

            Me.ComponentMetaData.Version = ver
        End Sub
        ''' <summary>
        ''' The license check comes first, and the base status is then returned as is, with no extra
        ''' rule added here.
        ''' </summary>
        Public Overrides Function Validate() As Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSValidationStatus
            Licensing.CheckLicense("IsAdvancedDerivedColumnEnabled")
            Dim status As Microsoft.SqlServer.Dts.Pipeline.Wrapper.DTSValidationStatus = MyBase.Validate()
            Return status
        End Function
        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer)
            MyBase.ProcessInput(inputID, buffer)
        End Sub
        Public Overrides ReadOnly Property ExpressionMode() As ExpressionMode
            Get
                Return ExpressionMode.DerivedColumn
            End Get
        End Property
    End Class
End Namespace
