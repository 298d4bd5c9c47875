' Stand-in for ESRI ArcObjects (ESRI.ArcGIS.Geodatabase), part of ArcGIS, which is not rebuilt here.
' Only the members that CreateSOMLrnFile calls; the classes behind them are in DataSourcesRaster.vb.
Namespace ESRI.ArcGIS.Geodatabase

    Public Enum esriDatasetType
        esriDTRasterDataset
    End Enum

    Public Enum rstPixelType
        PT_FLOAT
    End Enum

    Public Interface IPnt
        Property X As Double
        Property Y As Double
    End Interface

    Public Class Pnt
        Implements IPnt
        Public Property X As Double Implements IPnt.X
        Public Property Y As Double Implements IPnt.Y
    End Class

    Public Interface IRaster
    End Interface

    Public Interface IRasterDataset
        Function CreateDefaultRaster() As IRaster
    End Interface

    Public Interface IRasterCursor
        ''' <summary>Moves to the next block; False when none is left.</summary>
        Function [Next]() As Boolean
        ReadOnly Property PixelBlock As ESRI.ArcGIS.DataSourcesRaster.IPixelBlock3
        ''' <summary>Column and row of the current block's first cell.</summary>
        ReadOnly Property TopLeft As IPnt
    End Interface

    Public Interface IRasterWorkspace2
        Function CreateRasterDataset(Name As String, Format As String, Origin As IPoint,
                                     ColumnCount As Integer, RowCount As Integer,
                                     cellsizeX As Double, cellsizeY As Double,
                                     numBands As Integer, PixelType As rstPixelType,
                                     SpatialReference As ISpatialReference, Permanent As Boolean) As IRasterDataset
    End Interface

    Public Interface IWorkspace
        ReadOnly Property DatasetNames(Type As esriDatasetType) As IEnumDatasetName
    End Interface

    Public Interface IWorkspaceFactory
        Function OpenFromFile(fileName As String, hWnd As Integer) As IWorkspace
    End Interface

    Public Interface IEnumDatasetName
        ''' <summary>Nothing after the last name.</summary>
        Function [Next]() As IDatasetName
    End Interface

    Public Interface IDatasetName
        ReadOnly Property Name As String
        ReadOnly Property Type As esriDatasetType
    End Interface

End Namespace
