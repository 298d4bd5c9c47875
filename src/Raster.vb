' Wraps ArcObjects raster calls that create single-band floating-point raster datasets and open
' existing ones. Both create methods open the target folder through Workspace.OpenRasterWorkspace2
' and call CreateRasterDataset. One takes its size, cell size and spatial reference from the
' caller; the other reads them off an existing raster opened with OpenRaster. The open methods all
' go through OpenRasterDataset(path, name). The full-path overloads first split the path into
' folder and file name, and the raster-returning methods build the default raster from that
' dataset. Intermediate COM objects are released in Finally blocks, and most methods log failures
' to Logfile before rethrowing.
Imports System.IO
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase

Imports ESRI.ArcGIS.DataSourcesRaster

Imports ESRI.ArcGIS.esriSystem

Public Class Raster
    ''' <summary>
    ''' Creates a dataset whose origin corner is fixed at (0,0), so it spans vColumnCount*vCellSizeX
    ''' by vRowCount*vCellSizeY map units. For example, 100 columns of size 10 cover x from 0 to
    ''' 1000. The dataset is released before returning, so callers reopen it with OpenRasterDataset
    ''' to use it.
    ''' </summary>
    Public Shared Sub CreateRaster(ByVal vWorkspace As String, ByVal vFilename As String,
                                   ByVal vFormat As String, ByVal vColumnCount As Integer, ByVal vRowCount As Integer,
                                   ByVal vCellSizeX As Double, ByVal vCellSizeY As Double,
                                   ByVal aSpatialReference As ISpatialReference)
        Dim lPoint As IPoint = Nothing
        Dim lRasterWorkspace As IRasterWorkspace2 = Nothing
        Dim lRasterDataset As IRasterDataset = Nothing
        ' Band count and the PT_FLOAT pixel type are fixed here, so every raster created by this
        ' method is one float band.
        Dim vBands As Integer = 1

        Try
            lPoint = New ESRI.ArcGIS.Geometry.Point
            lPoint.X = 0
            lPoint.Y = 0

            lRasterWorkspace = Workspace.OpenRasterWorkspace2(vWorkspace)
            ' The final True is CreateRasterDataset's permanent flag, so the dataset is written to
            ' the workspace rather than kept as a temporary one.
            lRasterDataset = lRasterWorkspace.CreateRasterDataset(vFilename, vFormat, lPoint, vColumnCount, vRowCount,
                                                                  vCellSizeX, vCellSizeY,
                                                                  vBands, ESRI.ArcGIS.Geodatabase.rstPixelType.PT_FLOAT,
                                                                  aSpatialReference, True)

        Catch ex As Exception
            Throw ex
        Finally
            ' Cleanup sits in Finally so the workspace, dataset and point are released whether
            ' creation succeeded or threw.
            ComReleaser.ReleaseCOMObject(lRasterWorkspace)
            ComReleaser.ReleaseCOMObject(lRasterDataset)
            lRasterDataset = Nothing
            lRasterWorkspace = Nothing

            ComReleaser.ReleaseCOMObject(lPoint)

        End Try
    End Sub

    ''' <summary>
    ''' Makes an empty raster on the same grid as an existing one. A base raster of 200x100 cells
    ''' with extent minimum (1000, 2000) and mean cell size 5x5 gives a new raster with origin
    ''' (1000, 2000), 200 columns, 100 rows and 5x5 cells in the base spatial reference.
    ''' </summary>
    Public Shared Sub CreateRasterFromBaseRaster(ByVal vBaseRasterFullFilePath As String,
                                       ByVal vWorkspace As String, ByVal vFilename As String,
                                       ByVal vFormat As String)
        Dim vBaseRaster As ESRI.ArcGIS.Geodatabase.IRaster = Nothing
        Dim vRasterProps As IRasterProps = Nothing
        Dim vSpatialReference As ISpatialReference = Nothing
        Dim vExtent As IEnvelope = Nothing
        Dim vOrigin As IPoint = Nothing
        Dim vMeanCellSize As IPnt = Nothing
        Dim vBands As Integer = 1
        Dim vRasterWorkspace As IRasterWorkspace2 = Nothing
        Dim vRasterDataset As IRasterDataset = Nothing

        Try
            vBaseRaster = OpenRaster(vBaseRasterFullFilePath)
            ' The base raster is read through its IRasterProps interface. This refers to the same
            ' COM object, not a copy.
            vRasterProps = vBaseRaster

            vExtent = vRasterProps.Extent
            vOrigin = New ESRI.ArcGIS.Geometry.Point
            ' The lower-left corner of the base extent becomes the new raster's origin, which
            ' lines the two grids up cell for cell.
            vOrigin.X = vExtent.XMin
            vOrigin.Y = vExtent.YMin
            ' MeanCellSize gives the average cell width and height. The new raster therefore gets
            ' uniform cells even if the base cells vary slightly.
            vMeanCellSize = vRasterProps.MeanCellSize()
            vSpatialReference = vRasterProps.SpatialReference

            vRasterWorkspace = Workspace.OpenRasterWorkspace2(vWorkspace)
            vRasterDataset = vRasterWorkspace.CreateRasterDataset(vFilename, vFormat, vOrigin, vRasterProps.Width, vRasterProps.Height,
                                                                  vMeanCellSize.X, vMeanCellSize.Y,
                                                                  vBands, ESRI.ArcGIS.Geodatabase.rstPixelType.PT_FLOAT,
                                                                  vSpatialReference, True)
        Catch ex As Exception
            Logfile.toFile("Error in CreateRasterFromBaseRaster()", ex)
            ' The new exception carries only the prefixed message text, while the full original
            ' exception goes to the log file.
            Throw New Exception("Error in CreateRasterFromBaseRaster(): " & ex.Message)
        Finally
            ComReleaser.ReleaseCOMObject(vBaseRaster)
            ComReleaser.ReleaseCOMObject(vRasterProps)
            ComReleaser.ReleaseCOMObject(vRasterWorkspace)
            ComReleaser.ReleaseCOMObject(vRasterDataset)
            vBaseRaster = Nothing
            vRasterProps = Nothing
            vRasterWorkspace = Nothing
            vRasterDataset = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Opens the folder at path as a raster workspace and returns the dataset named name inside it.
    ''' The caller owns the returned dataset and must release it, because the Finally block releases
    ''' only the workspace objects.
    ''' </summary>
    Public Shared Function OpenRasterDataset(ByVal path As String, ByVal name As String) As ESRI.ArcGIS.Geodatabase.IRasterDataset
        Dim workspaceFactory As ESRI.ArcGIS.Geodatabase.IWorkspaceFactory = Nothing
        Dim workspace As ESRI.ArcGIS.Geodatabase.IWorkspace = Nothing
        Dim workspaceRaster As ESRI.ArcGIS.DataSourcesRaster.IRasterWorkspace = Nothing
        Try
            workspaceFactory = New ESRI.ArcGIS.DataSourcesRaster.RasterWorkspaceFactory
            ' The 0 is the window handle argument of OpenFromFile, meaning no parent window.
            workspace = workspaceFactory.OpenFromFile(path, 0)
            workspaceRaster = workspace
            OpenRasterDataset = workspaceRaster.OpenRasterDataset(name)
        Catch ex As Exception
            Logfile.toFile("Error in OpenRasterDataset: " & IO.Path.Combine(path, name), ex)
            ' The folder and file are appended to the message, and the original exception is kept
            ' as InnerException.
            Throw New Exception(ex.Message & ": " & IO.Path.Combine(path, name), ex)
        Finally
            ComReleaser.ReleaseCOMObject(workspaceRaster)
            ComReleaser.ReleaseCOMObject(workspace)
            ComReleaser.ReleaseCOMObject(workspaceFactory)
            workspaceRaster = Nothing
            workspace = Nothing
            workspaceFactory = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Splits a full path, for example rasters\dem.tif, into the folder rasters and the dataset
    ''' name dem.tif for the two-argument overload.
    ''' </summary>
    Public Shared Function OpenRasterDataset(ByVal vFullpath As String) As ESRI.ArcGIS.Geodatabase.IRasterDataset
        Try
            Dim vDirName As String = Path.GetDirectoryName(vFullpath)
            Dim vFileName As String = Path.GetFileName(vFullpath)

            OpenRasterDataset = OpenRasterDataset(vDirName, vFileName)
        Catch ex As Exception
            Logfile.toFile("Error in OpenRasterDataset", ex)
            Throw ex
        End Try
    End Function

    Public Shared Function OpenRaster(ByVal path As String, ByVal name As String) As ESRI.ArcGIS.Geodatabase.IRaster
        Dim rasterDataset As ESRI.ArcGIS.Geodatabase.IRasterDataset = Nothing

        Try
            rasterDataset = OpenRasterDataset(path, name)
            ' The dataset is only needed to build its default raster. It is released in Finally
            ' once the raster exists.
            OpenRaster = rasterDataset.CreateDefaultRaster
        Catch ex As Exception
            Logfile.toFile("Error in OpenRaster (Path: " & path & ", Raster: " & name & ")", ex)
            Throw ex
        Finally
            ComReleaser.ReleaseCOMObject(rasterDataset)
            rasterDataset = Nothing
        End Try
    End Function

    Public Shared Function OpenRaster2(ByVal path As String, ByVal name As String) As ESRI.ArcGIS.DataSourcesRaster.IRaster2
        Dim rasterDataset As ESRI.ArcGIS.Geodatabase.IRasterDataset = Nothing

        Try
            rasterDataset = OpenRasterDataset(path, name)
            ' The default raster is returned through its IRaster2 interface, which the assignment
            ' obtains implicitly from the object CreateDefaultRaster returns.
            OpenRaster2 = rasterDataset.CreateDefaultRaster
        Catch ex As Exception
            Logfile.toFile("Error in OpenRaster2", ex)
            Throw ex
        Finally
            ComReleaser.ReleaseCOMObject(rasterDataset)
            rasterDataset = Nothing
        End Try
    End Function

    Public Shared Function OpenRaster2(ByVal vFullFileNamepath As String) As ESRI.ArcGIS.DataSourcesRaster.IRaster2
        Dim rasterDataset As ESRI.ArcGIS.Geodatabase.IRasterDataset = Nothing

        Try
            ' Relies on the full-path OpenRasterDataset to split the path into folder and file
            ' name.
            rasterDataset = OpenRasterDataset(vFullFileNamepath)
            OpenRaster2 = rasterDataset.CreateDefaultRaster
        Catch ex As Exception
            Logfile.toFile("Error in OpenRaster2", ex)
            Throw ex
        Finally
            ComReleaser.ReleaseCOMObject(rasterDataset)
            rasterDataset = Nothing
        End Try
    End Function

    Public Shared Function OpenRaster(ByVal vFullpath As String) As ESRI.ArcGIS.Geodatabase.IRaster
        Try
            Dim vDirName As String = Path.GetDirectoryName(vFullpath)
            Dim vFileName As String = Path.GetFileName(vFullpath)

            ' Goes through the two-argument OpenRaster, so a failure is logged at each level
            ' before reaching the caller.
            OpenRaster = OpenRaster(vDirName, vFileName)
        Catch ex As Exception
            Logfile.toFile("Error in OpenRaster", ex)
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' When vRaster is Nothing, the method returns at once and vWidth and vHeight keep whatever
    ''' values the caller passed in. A raster without IRasterProps yields 0 for both.
    ''' </summary>
    Public Shared Sub GetWidthHeight(ByVal vRaster As ESRI.ArcGIS.Geodatabase.IRaster, ByRef vWidth As Integer, ByRef vHeight As Integer)
        If vRaster Is Nothing Then Exit Sub

        Dim vRasterProps As ESRI.ArcGIS.DataSourcesRaster.IRasterProps = Nothing

        Try
            If TypeOf vRaster Is IRasterProps Then
                vRasterProps = vRaster
                vWidth = vRasterProps.Width
                vHeight = vRasterProps.Height
            Else
                vWidth = 0
                vHeight = 0
            End If

        Catch ex As Exception
            Logfile.toFile("Error in GetEnvelope", ex)
            Throw ex
        Finally
            ' Only the local reference is cleared here. The properties object is the caller's
            ' raster, so it is not released.
            vRasterProps = Nothing
        End Try

    End Sub
End Class
