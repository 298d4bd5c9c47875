''' <summary>
''' Creates and opens ASCII grids through Raster and reads back their size, corner and cell size; a
''' missing file must throw and also be written to the log.
''' </summary>
Public Class RasterTests
    Inherits TempFolderTest

    ''' <summary>Width, height, lower-left corner and cell size of the raster file as it opens.</summary>
    Private Shared Function Grid(vFile As String) As (Integer, Integer, Double, Double, Double, Double)
        Dim vProps As ESRI.ArcGIS.DataSourcesRaster.IRasterProps = Raster.OpenRaster(vFile)
        Return (vProps.Width, vProps.Height, vProps.Extent.XMin, vProps.Extent.YMin, vProps.MeanCellSize().X, vProps.MeanCellSize().Y)
    End Function

    <Fact>
    Public Sub CreateRasterHasTheAskedGridAtTheOrigin()
        Raster.CreateRaster(Folder, "new.asc", "AAIGrid", 4, 3, 2.5, 5, Nothing)
        ' Cell sizes 2.5 and 5 differ, so the grid file gets dx and dy lines, and MeanCellSize
        ' reads those instead of cellsize.
        Assert.Equal((4, 3, 0.0, 0.0, 2.5, 5.0), Grid(Path.Combine(Folder, "new.asc")))
    End Sub

    <Fact>
    Public Sub CreateRasterFromBaseRasterCopiesTheBaseGrid()
        Raster.CreateRasterFromBaseRaster(WriteAsc("base.asc", "1 2 3", "4 5 6"), Folder, "copy.asc", "AAIGrid")
        ' WriteAsc puts the corner at (100, 200) with cell size 10, so the copy must keep those
        ' numbers and the base's 3 by 2 grid.
        Assert.Equal((3, 2, 100.0, 200.0, 10.0, 10.0), Grid(Path.Combine(Folder, "copy.asc")))
    End Sub

    <Fact>
    Public Sub OpenRasterOnMissingFileThrowsWithPathAndLogs()
        Dim vFile As String = Path.Combine(Folder, "missing.asc")
        Dim ex As Exception = Assert.Throws(Of Exception)(Function() Raster.OpenRaster(vFile))
        Assert.Contains(vFile, ex.Message)
        ' The log sits beside the test binaries and is only appended to, so the check accepts any
        ' line that contains the path.
        Assert.Contains(File.ReadLines(Path.Combine(AppContext.BaseDirectory, "CreateSOMLrnFile.log")), Function(l) l.Contains(vFile))
    End Sub

End Class
