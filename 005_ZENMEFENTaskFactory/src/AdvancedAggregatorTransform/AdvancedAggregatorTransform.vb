' Registers an asynchronous aggregating transform with the SSIS pipeline and hands nearly all
' design-time and run-time work to ExpressionBaseComponent, running it in Aggregator expression
' mode. On top of that it adds two component-level custom properties, VariableColumns and
' IsSortedInput, after the base properties are provided. It layers a license check and a
' sorted-input rule over base validation, and upgrade rewrites stored property values for
' components saved under an older metadata version.
Imports Microsoft.SqlServer.Dts.Pipeline
Imports Microsoft.SqlServer.Dts.Pipeline.Wrapper
Imports System.ComponentModel

Namespace AdvancedAggregatorTransform

    ''' <summary>
    ''' CurrentVersion 1 is the metadata version SSIS compares with a component's stored Version
    ''' when deciding whether PerformUpgrade must run.
    ''' </summary>
    <EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    <DtsPipelineComponentAttribute( _
    DisplayName:="TF Advanced Aggregator Transform", _
    Description:="Advanced Aggregator Transform", _
    UITypeName:="ZENMEFEN.TaskFactory.AdvancedAggregatorTransform.UI.AdvancedAggregatorUI,ZENMEFEN.TaskFactory100.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39", _
    IconResource:="ZENMEFEN.TaskFactory.aggregator-icon.ico", _
    CurrentVersion:=1, _
        ComponentType:=ComponentType.Transform)> _
    Public Class AdvancedAggregatorTransform
        Inherits ExpressionBaseComponent

        Public Sub New()
            MyBase.New()
        End Sub
        Public Overrides Sub ReinitializeMetaData()
            MyBase.ReinitializeMetaData()
        End Sub
        Public Overrides Sub ProvideComponentProperties()
            MyBase.ProvideComponentProperties()
            Me.ComponentMetaData.ContactInfo = "TF Advanced Aggregator Transform" & ";" & "http://www.garbenix.com"
            CreateCustomProperties()
        End Sub

        ''' <summary>
        ''' Each property is looked up by name before it is created, so running this on a component
        ''' that already has the properties adds nothing twice. IsSortedInput defaults to False.
        ''' </summary>
        Public Sub CreateCustomProperties()
            Dim propertyCollection As IDTSCustomPropertyCollection100
            Dim customProperty As IDTSCustomProperty100

            ' We need a VariableColumns property that the task factory will populate
            ' during pre execute with variables that exist on the package. We have to 
            ' know the IDs of the variables as well.
            propertyCollection = Me.ComponentMetaData.CustomPropertyCollection
            customProperty = SharedMethods.GetCustomPropertyInCollection(propertyCollection, "VariableColumns")
            If customProperty Is Nothing Then
                customProperty = SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "VariableColumns", "", Convert.ToString(""), "", True)
                ' ContainsID flags the value as holding object IDs, which is where the variable
                ' IDs mentioned above are kept.
                customProperty.ContainsID = True
            End If

            customProperty = SharedMethods.GetCustomPropertyInCollection(propertyCollection, "IsSortedInput")
            If customProperty Is Nothing Then
                customProperty = SharedMethods.CreateCustomProperty(Me.ComponentMetaData, "IsSortedInput", "Set this property to True if columns checked for grouping already sorted from upstream", Convert.ToBoolean(False), "", True)
            End If

        End Sub

        Public Overrides Sub PreExecute()
            MyBase.PreExecute()
        End Sub

        ''' <summary>
        ''' The license check runs before any validation. A base result other than VS_ISVALID is
        ''' returned unchanged, and only a valid result gets the extra check. Because AndAlso
        ''' short-circuits, ValidateForSortedInputs runs only when GetSortedInputFlag returns False.
        ''' If it then fails, its message is fired as error 8 and the component is reported broken.
        ''' </summary>
        Public Overrides Function Validate() As Wrapper.DTSValidationStatus
            Licensing.CheckLicense("IsAdvancedAggregatorEnabled")
            Dim status As DTSValidationStatus = MyBase.Validate()
            If status = Wrapper.DTSValidationStatus.VS_ISVALID Then
                Dim message As String = String.Empty
                If Not GetSortedInputFlag() AndAlso Not ValidateForSortedInputs(Me.ExpressionMode, message, Me.ExpressionColumns, Me.ComponentMetaData) Then
                    Me.ComponentMetaData.FireError(8, Me.ComponentMetaData.Name, message, "", 0, False)
                    Return Wrapper.DTSValidationStatus.VS_ISBROKEN
                Else
                    Return Wrapper.DTSValidationStatus.VS_ISVALID
                End If
            Else
                Return status
            End If
        End Function

        ''' <summary>
        ''' Acts only when the stored Version is below GetComponentVersion. Stored versions 0 and 1
        ''' have their VariableColumns value, and the Expression value of each output column,
        ''' rewritten by UpgradeCustomPropertiesForV1; output columns with no custom properties are
        ''' skipped. The Version is then stamped so later loads skip the block. For example, if
        ''' GetComponentVersion returns 1, a version 0 component is rewritten and saved as 1, while
        ''' a version 1 component is left alone.
        ''' </summary>
        Public Overrides Sub PerformUpgrade(ByVal pipelineVersion As Integer)
            Dim ver As Integer = GetComponentVersion()
            Dim outputCollection As IDTSOutput100
            If Me.ComponentMetaData.Version < ver Then
                ' when migrating from the version 0 raw 729 to version 1, we need to add the ValueType to the members in the Values string for custom properties
                If Me.ComponentMetaData.Version <= 1 Then
                    Me.UpgradeCustomPropertiesForV1(Me.ComponentMetaData.CustomPropertyCollection, "VariableColumns")
                    For Each outputCollection In Me.ComponentMetaData.OutputCollection
                        For Each outputColumn As IDTSOutputColumn100 In outputCollection.OutputColumnCollection
                            If outputColumn.CustomPropertyCollection.Count > 0 Then
                                Me.UpgradeCustomPropertiesForV1(outputColumn.CustomPropertyCollection, "Expression")
                            End If
                        Next
                    Next
                End If

                Me.ComponentMetaData.Version = ver
            End If
        End Sub
        Public Overrides Sub ProcessInput(ByVal inputID As Integer, ByVal buffer As Microsoft.SqlServer.Dts.Pipeline.PipelineBuffer)
            MyBase.ProcessInput(inputID, buffer)
        End Sub
        Public Overrides ReadOnly Property ExpressionMode() As ExpressionMode
            Get
                Return ExpressionMode.Aggregator
            End Get
        End Property
        ''' <summary>
        ''' Fixed at True; the setter discards its value, so nothing can switch the component to
        ''' synchronous behavior.
        ''' </summary>
        Public Overrides Property IsAsynchronousTransform() As Boolean
            Get
                Return True
            End Get
            Set(ByVal value As Boolean)
                ' no-op
            End Set
        End Property
        ''' <summary>
        ''' Likewise fixed: the component never offers an error output, whatever is assigned.
        ''' </summary>
        Public Overrides Property SupportErrorOut() As Boolean
            Get
                Return False
            End Get
            Set(ByVal value As Boolean)
                ' no-op
            End Set
        End Property
    End Class

End Namespace
