' Registers a derived column transform whose evaluation is done by ExpressionBaseComponent in
' DerivedColumn mode. It adds an empty VariableColumns property at setup and checks a license
' before base validation. On upgrade it converts VariableColumns plus the Expression property of
' every output and input column that has custom properties.
#Region " Namespaces "
Imports System.ComponentModel
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline
#End Region
Namespace AdvancedDerivedColumnTransform
    ''' <summary>
    ''' CurrentVersion 1 is the value GetComponentVersion returns in PerformUpgrade.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    <DtsPipelineComponent(DisplayName:="TF Advanced Derived Column Transform", _
            Description:="Advanced Derived Column Transform", _
            ComponentType:=Microsoft.SqlServer.Dts.Pipeline.ComponentType.Transform, _
            IconResource:="ZENMEFEN.TaskFactory.advanced-derived-column.ico", _
            UITypeName:="ZENMEFEN.TaskFactory.AdvancedDerivedColumnTransform.UI.AdvancedDerivedColumnUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", _
            CurrentVersion:=1)> _
    Public Class AdvancedDerivedColumnTransform

        Inherits ExpressionBaseComponent

#Region " New "
        Public Sub New()
            MyBase.New()
        End Sub
#End Region

#Region " Initialize "


        Public Overrides Sub ReinitializeMetaData()
            MyBase.ReinitializeMetaData()
        End Sub


        Public Overrides Sub ProvideComponentProperties()
            MyBase.ProvideComponentProperties()

            ComponentMetaData.ContactInfo = "TF Advanced Derived Column Transform;http://www.garbenix.com"

            CreateCustomProperties()
        End Sub

        ''' <summary>
        ''' Adds a VariableColumns property without first looking for an existing one, so it must
        ''' run once per component, as it does from ProvideComponentProperties. The value starts
        ''' empty, and ContainsID marks it as holding object IDs.
        ''' </summary>
        Public Sub CreateCustomProperties()

            Dim cpVariableColumns As IDTSCustomProperty100 = Me.ComponentMetaData.CustomPropertyCollection.[New]()
            cpVariableColumns.Name = "VariableColumns"
            cpVariableColumns.Value = ""
            cpVariableColumns.ContainsID = True


        End Sub

        Public Overrides Sub PreExecute()
            MyBase.PreExecute()
        End Sub

        ''' <summary>
        ''' The version is stamped after the outer If, so it is set to CurrentVersion on every call,
        ''' even when no conversion ran. With CurrentVersion 1, the conversion runs only for
        ''' metadata saved as version 0 or below.
        ''' </summary>
        Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
            Dim compVersion As Integer = Me.GetComponentVersion
            If Me.ComponentMetaData.Version < compVersion Then

                If Me.ComponentMetaData.Version <= 1 Then 'Upgrade the properties for VariableColumns and Expression
                    UpgradeCustomPropertiesForV1(Me.ComponentMetaData.CustomPropertyCollection, "VariableColumns")

                    For Each op As IDTSOutput100 In Me.ComponentMetaData.OutputCollection
                        For Each col As IDTSOutputColumn100 In op.OutputColumnCollection
                            If col.CustomPropertyCollection.Count > 0 Then
                                UpgradeCustomPropertiesForV1(col.CustomPropertyCollection, "Expression")
                            End If
                        Next
                    Next

                    ' Input columns are also searched for an Expression property, which the
                    ' aggregator upgrade does not do.
                    For Each ip As IDTSInput100 In Me.ComponentMetaData.InputCollection
                        For Each col As IDTSInputColumn100 In ip.InputColumnCollection
                            If col.CustomPropertyCollection.Count > 0 Then
                                UpgradeCustomPropertiesForV1(col.CustomPropertyCollection, "Expression")
                            End If
                        Next
                    Next

                End If
            End If
            Me.ComponentMetaData.Version = compVersion
        End Sub

#End Region

        ''' <summary>
        ''' The license check runs before the base validation, whose result is returned as is.
        ''' </summary>
        Public Overrides Function Validate() As DTSValidationStatus
            'Check for enterprise License
            Licensing.CheckLicense("IsAdvancedDerivedColumnEnabled")

            Return MyBase.Validate()
        End Function

        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)
            MyBase.ProcessInput(inputID, buffer)
        End Sub

#Region " Properties "
        ''' <summary>
        ''' Selects the derived-column behavior of the shared base component.
        ''' </summary>
        Public Overrides ReadOnly Property ExpressionMode() As ExpressionMode
            Get
                Return ExpressionMode.DerivedColumn
            End Get
        End Property

#End Region


    End Class

    ''' <summary>
    ''' Same strings as the class attribute; keep both in step.
    ''' </summary>
    Public Class Constants
        Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.AdvancedDerivedColumnTransform.UI.AdvancedDerivedColumnUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
        Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.advanced-derived-column.ico"
    End Class

End Namespace
