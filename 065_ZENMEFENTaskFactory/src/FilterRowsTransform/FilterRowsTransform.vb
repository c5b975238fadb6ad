' Filters data-flow rows by an expression, with the per-row work, validation and pre-execution
' left to ExpressionBaseComponent. This class sets up the component's metadata: it names the
' single output, adds the custom properties that hold the filter expression, and stamps and
' upgrades the component version. It also adds a license check before validation, refuses to
' delete an output marked as default, and reports the FilterRows expression mode that the base
' class reads.
Imports Microsoft.SqlServer.Dts.Pipeline

Namespace FilterRowsTransform

    ''' <summary>
    ''' Repeats the editor type name and icon resource given in the attribute below, as string
    ''' constants for other code.
    ''' </summary>
    Public Class Constants
        Public Const UI_TYPE_NAME As String = "ZENMEFEN.TaskFactory.FilterRowsTransform.UI.FilterRowsTransformUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39"
        Public Const ICON_FILE As String = "ZENMEFEN.TaskFactory.filter-rows-icon.ico"
    End Class

    <DtsPipelineComponent(
        UITypeName:="ZENMEFEN.TaskFactory.FilterRowsTransform.UI.FilterRowsTransformUI,ZENMEFEN.TaskFactory140.UI,Version=1.0.0.0,Culture=neutral,PublicKeyToken=47acf905d0337c39",
        CurrentVersion:=1,
        DisplayName:="TF Filter Rows Transform",
        Description:="Filter Rows Transform",
        ComponentType:=ComponentType.Transform,
        IconResource:="ZENMEFEN.TaskFactory.filter-rows-icon.ico")>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    Public Class FilterRowsTransform
        Inherits ExpressionBaseComponent

        Public Sub New()

        End Sub

        Public Overrides Sub ProvideComponentProperties()
            ' Runs first; the code below reads OutputCollection(0) and assumes it already exists
            ' at that point.
            MyBase.ProvideComponentProperties()

            ComponentMetaData.ContactInfo = "TF Filter Rows Transform;http://www.tools.example"

            ' Name the (one and only) output
            Dim filteredOutput As Wrapper.IDTSOutput100 = ComponentMetaData.OutputCollection(0)
            filteredOutput.Name = "Filtered Output"

            Dim cpcl = filteredOutput.CustomPropertyCollection

            SharedMethods.CreateCustomPropertyInCollection(cpcl, "LastError", "Last Error Text", String.Empty, String.Empty, False, False)

            cpcl = filteredOutput.CustomPropertyCollection
            ' PerformUpgrade looks up this same "Expression" name, so the two must stay in step.
            Dim cpFilter As Wrapper.IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(cpcl, "Expression", "Filter Expression", String.Empty, String.Empty, True, True)

            cpcl = filteredOutput.CustomPropertyCollection
            SharedMethods.CreateCustomPropertyInCollection(cpcl, "FriendlyExpression", "Friendly Filter Expression", String.Empty, "" _
                                                           , True, False)

            cpcl = filteredOutput.CustomPropertyCollection
            ' Created with Nothing as its value, unlike the string properties above, which start
            ' from String.Empty.
            Dim exp As Wrapper.IDTSCustomProperty100 = SharedMethods.CreateCustomPropertyInCollection(cpcl, "ExpressionColumn" _
                                                                                  , "The expression object", Nothing, "", True, False)

            ' Set the version number
            SetComponentVersion()
        End Sub

        ''' <summary>
        ''' When the stored version is older, the V1 upgrade is applied to the "Expression" property
        ''' and the version is then raised. For example, if the stored version is 1 and
        ''' GetComponentVersion returns 2, the upgrade runs and Version becomes 2; a component
        ''' already at the latest version is left untouched.
        ''' </summary>
        Public Overrides Sub PerformUpgrade(pipelineVersion As Integer)
            Dim latestVersion As Integer = GetComponentVersion()
            ' Upgrade an older version to current
            If ComponentMetaData.Version < latestVersion Then
                '   Perform any custom upgrades, dependent on ComponentMetaData.Version (ie upto the latestVersion)
                If ComponentMetaData.Version <= 1 Then
                    UpgradeCustomPropertiesForV1(ComponentMetaData.OutputCollection(0).CustomPropertyCollection, "Expression")
                End If

                ' Update the custom component version to the latest version
                ComponentMetaData.Version = latestVersion
            End If
        End Sub

        Public Overrides Sub PreExecute()
            MyBase.PreExecute()
        End Sub

        Public Overrides Function Validate() As Wrapper.DTSValidationStatus

            ' Check license
            Licensing.CheckLicense("IsFilterRowsTransformEnabled")

            Return MyBase.Validate()
        End Function


        Public Overrides Sub ProcessInput(inputID As Integer, buffer As PipelineBuffer)
            MyBase.ProcessInput(inputID, buffer)
        End Sub

        Public Overrides Sub DeleteOutput(outputID As Integer)
            Dim output As Wrapper.IDTSOutput100 = ComponentMetaData.OutputCollection.GetObjectByID(outputID)

            Dim cpDefOut As Wrapper.IDTSCustomProperty100 = Nothing
            Try
                ' Indexing a missing property throws, and that exception is swallowed here, so
                ' cpDefOut stays Nothing for ordinary outputs.
                cpDefOut = output.CustomPropertyCollection("IsDefaultOutput")
            Catch
            End Try

            ' It is the presence of IsDefaultOutput, not its value, that marks an output as one
            ' that cannot be deleted.
            If cpDefOut IsNot Nothing Then Throw New Exception("Cannot delete the default output")
            MyBase.DeleteOutput(outputID)
        End Sub

        Public Overrides ReadOnly Property ExpressionMode() As ZENMEFEN.TaskFactory.ExpressionMode
            Get
                ' Base-class logic uses this value to treat the expressions as row filters.
                Return ZENMEFEN.TaskFactory.ExpressionMode.FilterRows
            End Get
        End Property

    End Class

End Namespace
