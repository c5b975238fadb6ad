Public Class SharepointDestinationTests

    <Fact>
    Public Sub UpgradeFromVersion1_SwapsNameAndDescriptionOfOldColumns()
        Dim pipe As New MainPipeClass()
        Dim component = pipe.ComponentMetaDataCollection.New()
        component.ComponentClassID = GetType(SharepointDestination.SharepointDestination).AssemblyQualifiedName
        Dim wrapper = component.Instantiate()
        wrapper.ProvideComponentProperties()
        ' A package saved at version 1 in the old layout: the internal name in Name, the display name in Description.
        component.Version = 1
        Dim column = component.InputCollection(0).ExternalMetadataColumnCollection.New()
        column.Name = "Due_x0020_Date"
        column.Description = "Due Date"

        wrapper.PerformUpgrade(0)

        Assert.Equal("Due Date", column.Name)
        Assert.Equal("Due_x0020_Date", column.Description)
    End Sub
End Class
