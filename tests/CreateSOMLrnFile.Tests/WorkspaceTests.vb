''' <summary>
''' Checks how Workspace opens folders, finds rasters by name and classifies workspace names.
''' </summary>
Public Class WorkspaceTests
    Inherits TempFolderTest

    <Fact>
    Public Sub OpenOnMissingFolderGivesNothing()
        Dim vMissing As String = Path.Combine(Folder, "none")
        ' A folder that does not exist gives Nothing from both open methods, not an exception.
        Assert.Null(Workspace.OpenWorkspace(vMissing, Workspace.WorkspaceType.Raster))
        Assert.Null(Workspace.OpenRasterWorkspace2(vMissing))
    End Sub

    <Fact>
    Public Sub RasterExistsIgnoresCase()
        WriteAsc("Elev.asc", "1")
        Assert.True(Workspace.RasterExists(Folder, "eLEV.ASC"))
        Assert.False(Workspace.RasterExists(Folder, "slope.asc"))
    End Sub

    ''' <summary>
    ''' A name with both a space and a special character gets the combined result, not either single
    ''' one, while underscores and digits after the first character pass.
    ''' </summary>
    <Theory>
    <InlineData("", Workspace.CheckWorkspaceNameResult.EmptyString)>
    <InlineData("1data", Workspace.CheckWorkspaceNameResult.StartsWithNumber)>
    <InlineData("my data", Workspace.CheckWorkspaceNameResult.ContainsSpaces)>
    <InlineData("data!", Workspace.CheckWorkspaceNameResult.ContainsSpecialCharacters)>
    <InlineData("my data!", Workspace.CheckWorkspaceNameResult.ContainsSpacesAndSpecialCharacters)>
    <InlineData("My_Data2", Workspace.CheckWorkspaceNameResult.OK)>
    Public Sub CheckWorkspaceNameGivesEachResult(vName As String, vExpected As Workspace.CheckWorkspaceNameResult)
        Assert.Equal(vExpected, Workspace.CheckWorkspaceName(vName))
    End Sub

End Class
