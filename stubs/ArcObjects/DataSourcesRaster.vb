' Stand-in for ESRI ArcObjects (ESRI.ArcGIS.DataSourcesRaster), part of ArcGIS, which is not rebuilt here.
' A raster workspace is a folder and a raster dataset one ESRI ASCII grid (.asc) file in it.
Namespace ESRI.ArcGIS.DataSourcesRaster

    Public Interface IRasterWorkspace
        Function OpenRasterDataset(Name As String) As IRasterDataset
    End Interface

    Public Interface IRaster2
        ''' <summary>A cursor over blocks of size.X columns by size.Y rows, standing on its first block.</summary>
        Function CreateCursorEx(pPixelBlockSize As IPnt) As IRasterCursor
    End Interface

    Public Interface IRasterProps
        ReadOnly Property Width As Integer
        ReadOnly Property Height As Integer
        ReadOnly Property Extent As IEnvelope
        Function MeanCellSize() As IPnt
        ReadOnly Property SpatialReference As ISpatialReference
        ''' <summary>One entry per band, or Nothing when the raster has no NoData value.</summary>
        ReadOnly Property NoDataValue As Object
    End Interface

    Public Interface IPixelBlock3
        ReadOnly Property Width As Integer
        ReadOnly Property Height As Integer
        ''' <summary>A Double array indexed (column, row).</summary>
        ReadOnly Property PixelData(pPlane As Integer) As Object
    End Interface

    Public Class RasterWorkspaceFactory
        Implements IWorkspaceFactory

        Public Function OpenFromFile(fileName As String, hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            If Not Directory.Exists(fileName) Then Throw New DirectoryNotFoundException("Raster workspace not found: " & fileName)
            Return New RasterWorkspace(fileName)
        End Function
    End Class

    Friend Class RasterWorkspace
        Implements IWorkspace, IRasterWorkspace, IRasterWorkspace2

        Private ReadOnly mFolder As String

        Public Sub New(vFolder As String)
            mFolder = vFolder
        End Sub

        Public ReadOnly Property DatasetNames(Type As esriDatasetType) As IEnumDatasetName Implements IWorkspace.DatasetNames
            Get
                ' Type is ignored and only *.asc files are listed in this stub, whereas ArcObjects
                ' filters the folder's datasets by the given dataset type across all raster
                ' formats it reads.
                Return New DatasetNameEnum(Directory.GetFiles(mFolder, "*.asc"))
            End Get
        End Property

        Public Function OpenRasterDataset(Name As String) As IRasterDataset Implements IRasterWorkspace.OpenRasterDataset
            Dim vFile As String = Path.Combine(mFolder, Name)
            If Not File.Exists(vFile) Then Throw New FileNotFoundException("Raster dataset not found", vFile)
            Return New GridDataset(vFile)
        End Function

        ''' <summary>Writes an ASCII grid with every cell NoData (-9999); the format is ignored.</summary>
        Public Function CreateRasterDataset(Name As String, Format As String, Origin As IPoint,
                                            ColumnCount As Integer, RowCount As Integer,
                                            cellsizeX As Double, cellsizeY As Double,
                                            numBands As Integer, PixelType As rstPixelType,
                                            SpatialReference As ISpatialReference, Permanent As Boolean) As IRasterDataset Implements IRasterWorkspace2.CreateRasterDataset
            ' Besides Format, this stub also ignores numBands, PixelType, SpatialReference and
            ' Permanent and always writes a one-band ASCII grid, whereas ArcObjects creates a
            ' dataset with numBands bands of the given pixel type and attaches the spatial
            ' reference.
            Dim vFile As String = Path.Combine(mFolder, Name)
            Dim vText As New StringBuilder
            vText.AppendLine(FormattableString.Invariant($"ncols {ColumnCount}"))
            vText.AppendLine(FormattableString.Invariant($"nrows {RowCount}"))
            vText.AppendLine(FormattableString.Invariant($"xllcorner {Origin.X}"))
            vText.AppendLine(FormattableString.Invariant($"yllcorner {Origin.Y}"))
            If cellsizeX = cellsizeY Then
                vText.AppendLine(FormattableString.Invariant($"cellsize {cellsizeX}"))
            Else
                vText.AppendLine(FormattableString.Invariant($"dx {cellsizeX}"))
                vText.AppendLine(FormattableString.Invariant($"dy {cellsizeY}"))
            End If
            vText.AppendLine("NODATA_value -9999")
            Dim vRow As String = String.Join(" ", Enumerable.Repeat("-9999", ColumnCount))
            For i As Integer = 1 To RowCount
                vText.AppendLine(vRow)
            Next
            File.WriteAllText(vFile, vText.ToString())
            Return New GridDataset(vFile)
        End Function
    End Class

    Friend Class DatasetNameEnum
        Implements IEnumDatasetName

        Private ReadOnly mFiles As IEnumerator(Of String)

        Public Sub New(vFiles As IEnumerable(Of String))
            mFiles = vFiles.GetEnumerator()
        End Sub

        Public Function [Next]() As IDatasetName Implements IEnumDatasetName.Next
            If Not mFiles.MoveNext() Then Return Nothing
            Return New DatasetName(Path.GetFileName(mFiles.Current))
        End Function
    End Class

    Friend Class DatasetName
        Implements IDatasetName

        Public Sub New(vName As String)
            Name = vName
        End Sub

        Public ReadOnly Property Name As String Implements IDatasetName.Name
        Public ReadOnly Property Type As esriDatasetType = esriDatasetType.esriDTRasterDataset Implements IDatasetName.Type
    End Class

    Friend Class GridDataset
        Implements IRasterDataset

        Private ReadOnly mFile As String

        Public Sub New(vFile As String)
            mFile = vFile
        End Sub

        Public Function CreateDefaultRaster() As IRaster Implements IRasterDataset.CreateDefaultRaster
            Return New GridRaster(mFile)
        End Function
    End Class

    ''' <summary>
    ''' One ASCII grid read into memory: header keys in any case, then the rows, top row first.
    ''' </summary>
    Friend Class GridRaster
        Implements IRaster, IRaster2, IRasterProps

        Private ReadOnly mHeader As New Dictionary(Of String, Double)
        ''' <summary>Indexed (column, row), row 0 on top.</summary>
        Friend ReadOnly Cells As Double(,)

        Public Sub New(vFile As String)
            Dim vValues As New List(Of Double)
            For Each vLine As String In File.ReadLines(vFile)
                Dim vTokens As String() = vLine.Split(New Char() {}, StringSplitOptions.RemoveEmptyEntries)
                If vTokens.Length = 0 Then Continue For
                If Char.IsLetter(vTokens(0)(0)) Then
                    mHeader(vTokens(0).ToLowerInvariant()) = Double.Parse(vTokens(1), CultureInfo.InvariantCulture)
                Else
                    vValues.AddRange(vTokens.Select(Function(t) Double.Parse(t, CultureInfo.InvariantCulture)))
                End If
            Next
            ReDim Cells(Width - 1, Height - 1)
            For vRow As Integer = 0 To Height - 1
                For vColumn As Integer = 0 To Width - 1
                    Cells(vColumn, vRow) = vValues(vRow * Width + vColumn)
                Next
            Next
        End Sub

        Public ReadOnly Property Width As Integer Implements IRasterProps.Width
            Get
                Return CInt(mHeader("ncols"))
            End Get
        End Property

        Public ReadOnly Property Height As Integer Implements IRasterProps.Height
            Get
                Return CInt(mHeader("nrows"))
            End Get
        End Property

        Public ReadOnly Property Extent As IEnvelope Implements IRasterProps.Extent
            Get
                Return New Envelope(mHeader("xllcorner"), mHeader("yllcorner"))
            End Get
        End Property

        Public Function MeanCellSize() As IPnt Implements IRasterProps.MeanCellSize
            If mHeader.ContainsKey("cellsize") Then Return New Pnt With {.X = mHeader("cellsize"), .Y = mHeader("cellsize")}
            Return New Pnt With {.X = mHeader("dx"), .Y = mHeader("dy")}
        End Function

        Public ReadOnly Property SpatialReference As ISpatialReference Implements IRasterProps.SpatialReference
            Get
                ' Always Nothing in this stub, so callers that copy a spatial reference pass
                ' Nothing on to CreateRasterDataset.
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property NoDataValue As Object Implements IRasterProps.NoDataValue
            Get
                If Not mHeader.ContainsKey("nodata_value") Then Return Nothing
                Return New Double() {mHeader("nodata_value")}
            End Get
        End Property

        Public Function CreateCursorEx(pPixelBlockSize As IPnt) As IRasterCursor Implements IRaster2.CreateCursorEx
            Return New GridCursor(Me, CInt(pPixelBlockSize.X), CInt(pPixelBlockSize.Y))
        End Function
    End Class

    ''' <summary>Walks the blocks left to right, then top to bottom; edge blocks are cut to the raster.</summary>
    Friend Class GridCursor
        Implements IRasterCursor

        Private ReadOnly mRaster As GridRaster
        Private ReadOnly mBlockWidth As Integer
        Private ReadOnly mBlockHeight As Integer
        Private mLeft As Integer
        Private mTop As Integer

        Public Sub New(vRaster As GridRaster, vBlockWidth As Integer, vBlockHeight As Integer)
            mRaster = vRaster : mBlockWidth = vBlockWidth : mBlockHeight = vBlockHeight
        End Sub

        Public Function [Next]() As Boolean Implements IRasterCursor.Next
            If mTop >= mRaster.Height Then Return False
            mLeft += mBlockWidth
            If mLeft >= mRaster.Width Then mLeft = 0 : mTop += mBlockHeight
            Return mTop < mRaster.Height
        End Function

        Public ReadOnly Property TopLeft As IPnt Implements IRasterCursor.TopLeft
            Get
                Return New Pnt With {.X = mLeft, .Y = mTop}
            End Get
        End Property

        Public ReadOnly Property PixelBlock As IPixelBlock3 Implements IRasterCursor.PixelBlock
            Get
                Dim vData(Math.Min(mBlockWidth, mRaster.Width - mLeft) - 1, Math.Min(mBlockHeight, mRaster.Height - mTop) - 1) As Double
                For vColumn As Integer = 0 To vData.GetUpperBound(0)
                    For vRow As Integer = 0 To vData.GetUpperBound(1)
                        vData(vColumn, vRow) = mRaster.Cells(mLeft + vColumn, mTop + vRow)
                    Next
                Next
                Return New GridPixelBlock(vData)
            End Get
        End Property
    End Class

    Friend Class GridPixelBlock
        Implements IPixelBlock3

        Private ReadOnly mData As Double(,)

        Public Sub New(vData As Double(,))
            mData = vData
        End Sub

        Public ReadOnly Property Width As Integer Implements IPixelBlock3.Width
            Get
                Return mData.GetLength(0)
            End Get
        End Property

        Public ReadOnly Property Height As Integer Implements IPixelBlock3.Height
            Get
                Return mData.GetLength(1)
            End Get
        End Property

        ''' <summary>An ASCII grid has one band, band 0.</summary>
        Public ReadOnly Property PixelData(pPlane As Integer) As Object Implements IPixelBlock3.PixelData
            Get
                ' pPlane is not checked, so any plane number returns band 0's array, and the array
                ' is always Double, whereas ArcObjects returns an array of the raster's own pixel
                ' type.
                Return mData
            End Get
        End Property
    End Class

End Namespace
