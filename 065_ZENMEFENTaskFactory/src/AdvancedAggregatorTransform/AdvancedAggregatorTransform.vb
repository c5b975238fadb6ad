' Registers an asynchronous aggregating transform and leaves almost all row work to
' ExpressionBaseComponent, which it steers by returning ExpressionMode.Aggregator. On its own it
' adds two component properties and checks a license before the base validation. It then runs
' ValidateForSortedInputs unless IsSortedInput is True. PerformUpgrade converts metadata saved at
' version 1 or below: it upgrades VariableColumns and each output column's Expression property,
' then stamps the version from the attribute.
#Region " Namespaces "
Imports System.ComponentModel
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports Microsoft.SqlServer.Dts.Pipeline
#End Region
Namespace AdvancedAggregatorTransform
    ''' <summary>
    ''' CurrentVersion here is what GetComponentVersion returns in PerformUpgrade. The icon and UI
    ''' type strings repeat the ones in Constants below, so a change must be made in both places.
    ''' </summary>
    <EditorBrowsable(EditorBrowsableState.Never)> _
    <DtsPipelineComponent(DisplayName:="TF Advanced Aggregator Transform", _
        Description:="Advanced Aggregator Transform", _
        ComponentType:=Microsoft.SqlServer.Dts.Pipeline.ComponentType.Transform, _
        IconResource:="ZENMEFEN.TaskFactory.aggregator-icon.ico", _
        UITypeName:="ZENMEFEN.TaskFactory.AdvancedAggregatorTransform.UI.AdvancedAggregatorUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", _
        CurrentVersion:=1)> _
    Public Class AdvancedAggregatorTransform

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

            ComponentMetaData.ContactInfo = "TF Advanced Aggregator Transform;http://www.garbenix.com"

            CreateCustomProperties()
        End Sub

        ''' <summary>
        ''' Each property is created only when a lookup by name finds none, so the call can repeat
        ''' without making duplicates. VariableColumns starts empty and is flagged ContainsID, which
        ''' marks its value as holding object IDs.
        ''' </summary>
        Public Sub CreateCustomProperties()
            If SharedMethods.GetCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, "VariableColumns") Is Nothing Then
                Dim cpVariableColumns As IDTSCustomProperty100 = SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "VariableColumns", "", Convert.ToString(""), "", True)
                cpVariableColumns.ContainsID = True
            End If

            If SharedMethods.GetCustomPropertyInCollection(Me.ComponentMetaData.CustomPropertyCollection, "IsSortedInput") Is Nothing Then
                SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "IsSortedInput", "Set this property to True if columns checked for grouping already sorted from upstream", Convert.ToBoolean(False), "", True)
            End If

        End Sub

        Public Overrides Sub PreExecute()
            MyBase.PreExecute()
        End Sub

        ''' <summary>
        ''' The license check runs first. Any non-valid base result is then returned unchanged, so
        ''' the sorted-input check only runs on metadata the base accepts.
        ''' </summary>
        Public Overrides Function Validate() As DTSValidationStatus
            'Check for enterprise License
            Licensing.CheckLicense("IsAdvancedAggregatorEnabled")

            Dim baseResult As DTSValidationStatus = MyBase.Validate()
            If baseResult <> DTSValidationStatus.VS_ISVALID Then
                Return baseResult
            End If

            Dim errorText As String = String.Empty
            ' Skipped when IsSortedInput is set; otherwise a failed check fires error code 8 with
            ' the text the check filled in and marks the component broken.
            If (Me.GetIsSortedInput() = False AndAlso ValidateForSortedInputs(Me.ExpressionMode, errorText, Me.ExpressionColumns, Me.ComponentMetaData) = False) Then
                ComponentMetaData.FireError(8, ComponentMetaData.Name, errorText, "", 0, False)
                Return DTSValidationStatus.VS_ISBROKEN
            End If

            Return DTSValidationStatus.VS_ISVALID
        End Function

        Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
            Dim compVersion As Integer = Me.GetComponentVersion
            ' Skipped when the saved version is already current. With CurrentVersion 1, metadata
            ' saved as version 0 passes both tests, is converted and is stamped 1, while metadata
            ' saved as 1 is left alone.
            If Me.ComponentMetaData.Version < compVersion Then

                If Me.ComponentMetaData.Version <= 1 Then 'Upgrade the properties for VariableColumns and Expression
                    UpgradeCustomPropertiesForV1(Me.ComponentMetaData.CustomPropertyCollection, "VariableColumns")

                    For Each op As IDTSOutput100 In Me.ComponentMetaData.OutputCollection
                        For Each col As IDTSOutputColumn100 In op.OutputColumnCollection
                            ' Columns without any custom properties have no Expression to convert.
                            If col.CustomPropertyCollection.Count > 0 Then
                                UpgradeCustomPropertiesForV1(col.CustomPropertyCollection, "Expression")
                            End If
                        Next
                    Next
                End If

                ' Stamping the version after conversion keeps the same metadata from being
                ' converted again on the next load.
                Me.ComponentMetaData.Version = compVersion
            End If

        End Sub


#End Region

        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As PipelineBuffer)
            MyBase.ProcessInput(inputID, buffer)
        End Sub

#Region " Properties "
        Public Overrides ReadOnly Property ExpressionMode() As ExpressionMode
            Get
                Return ExpressionMode.Aggregator
            End Get
        End Property

        ''' <summary>
        ''' The setter discards its value, so the component reports itself asynchronous whatever a
        ''' caller assigns.
        ''' </summary>
        Public Overrides Property IsAsynchronousTransform() As Boolean
            Set(ByVal value As Boolean)
                'DO NOT USE
            End Set
            Get
                Return True 'return True to indicate this is an Async Component which will be
                '           handling the pipelinebuffer, to show the buffer margin.
            End Get
        End Property

        ''' <summary>
        ''' Always False, and the setter ignores assignments, so the base class always sees error
        ''' output support turned off.
        ''' </summary>
        Public Overrides Property SupportErrorOut() As Boolean
            Get
                Return False
            End Get
            Set(value As Boolean)

            End Set
        End Property

#End Region


    End Class

    ''' <summary>
    ''' Same UI type name and icon resource as the attribute on the class; editing one without the
    ''' other leaves them out of step.
    ''' </summary>
    Public Class Constants
        Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.AdvancedAggregatorTransform.UI.AdvancedAggregatorUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
        Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.aggregator-icon.ico"
    End Class

End Namespace
