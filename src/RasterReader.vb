' Opens a raster file and hands out one band's values one pixel per call, each with its column and
' row in the whole raster. The constructors open the raster, choose a block size and read the
' band's NoData value. The first ReadNextValue call creates a raster cursor; each time a block's
' value array is used up, the next block is pulled from that cursor. The cursor, the current value
' array, its size and the read position inside it are the state carried between calls. Dispose
' releases the cursor and the raster COM objects.
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Geodatabase

''' <summary>
''' RasterReader
''' Einlesen eines Rasters
''' Reads one band of one raster pixel by pixel through a raster cursor. Blocks are walked
''' in cursor order, and within a block column by column, then row by row.
''' </summary>
Public Class RasterReader
    Implements IDisposable

    Private mRaster As IRaster
    Private mBandNumber As Integer
    ''' <summary>
    ''' NoData value of the chosen band; it is 0 when the raster reports none (see MyNew).
    ''' </summary>
    Private mNoDataValue As Double
    Private mPixelBlockSizeX As Integer
    Private mPixelBlockSizeY As Integer
    ''' <summary>
    ''' Created on the first ReadNextPixelBlockArray call and stays Nothing until then.
    ''' </summary>
    Private mRasterCursor As IRasterCursor

    ''' <summary>
    ''' Size of the block now being read, taken from the pixel block. ReadNextValue uses it to
    ''' decide when to wrap to the next row or fetch the next block.
    ''' </summary>
    Private mCurrentPixelBlockArrayWidth As Integer
    Private mCurrentPixelBlockArrayHeight As Integer
    ''' <summary>
    ''' Band values of the current block, indexed (column, row). Nothing means the next
    ''' ReadNextValue call must fetch a new block.
    ''' </summary>
    Private mCurrentPixelBlockArray As System.Array
    Private mCurrentPixelBlockArrayPositionX As Integer
    Private mCurrentPixelBlockArrayPositionY As Integer


    ''' <summary>
    ''' Default gives 1024 x 1024 blocks; OneRowAllPixels gives blocks one row high and as wide as
    ''' the raster.
    ''' </summary>
    Public Enum BlockSizeType
        [Default]
        OneRowAllPixels
    End Enum

    Public Sub New(vRasterFullpath As String, vBandNumber As Integer, vBlockSizeType As BlockSizeType)
        mRaster = Raster.OpenRaster(vRasterFullpath)
        Dim vPixelBlockSizeX As Integer
        Dim vPixelBlockSizeY As Integer
        Select Case vBlockSizeType
            Case BlockSizeType.Default : vPixelBlockSizeX = 1024 : vPixelBlockSizeY = 1024
            Case BlockSizeType.OneRowAllPixels
                Dim vWidth As Integer
                Dim vHeight As Integer
                ' Example: a 500 x 300 raster gives 500 x 1 blocks, so the cursor yields 300
                ' blocks, one per row. A raster without IRasterProps returns a width of 0 here.
                GetWidthHeight(mRaster, vWidth, vHeight)
                vPixelBlockSizeX = vWidth
                vPixelBlockSizeY = 1
        End Select
        ' mRaster must already be open here because MyNew reads the NoData value from it.
        MyNew(vBandNumber, vPixelBlockSizeX, vPixelBlockSizeY)
    End Sub

    Public Sub New(vRasterFullpath As String, vBandNumber As Integer, vPixelBlockSizeX As Integer, vPixelBlockSizeY As Integer)
        mRaster = Raster.OpenRaster(vRasterFullpath)
        MyNew(vBandNumber, vPixelBlockSizeX, vPixelBlockSizeY)
    End Sub

    Private Sub MyNew(vBandNumber As Integer, vPixelBlockSizeX As Integer, vPixelBlockSizeY As Integer)
        mBandNumber = vBandNumber
        Dim vNoDataValue As Object = GetNoDataValue(mRaster, vBandNumber)
        ' GetNoDataValue returns Nothing when there is no per-band array, and CDbl turns Nothing
        ' into 0. A failed conversion leaves the field at its default 0.
        Try : mNoDataValue = CDbl(vNoDataValue) : Catch ex As Exception : End Try
        mPixelBlockSizeX = vPixelBlockSizeX
        mPixelBlockSizeY = vPixelBlockSizeY
    End Sub

    Public ReadOnly Property NoDataValue As Double
        Get
            Return mNoDataValue
        End Get
    End Property

    Public ReadOnly Property PixelBlockSizeX As Integer
        Get
            Return mPixelBlockSizeX
        End Get
    End Property

    Public ReadOnly Property PixelBlockSizeY As Integer
        Get
            Return mPixelBlockSizeY
        End Get
    End Property

    ''' <summary>
    ''' Liefert den nächsten Wert der einzulesenden Kachel (vNextValue) und dessen Position (vX,vY).
    ''' </summary>
    ''' <returns>
    ''' True : OK, nächster Wert vorhanden
    ''' False:End of File</returns>
    Public Function ReadNextValue(ByRef vX As Integer, ByRef vY As Integer, ByRef vNextValue As Double) As Boolean
        Try
            ' Outputs are zeroed first, so a False return hands back 0, 0 and 0.
            vX = 0 : vY = 0 : vNextValue = 0
            ' The array is Nothing on the first call or after the previous block was used up. A
            ' False result from the fetch means the cursor has no more blocks.
            If mCurrentPixelBlockArray Is Nothing Then
                If Not ReadNextPixelBlockArray(mCurrentPixelBlockArray, mCurrentPixelBlockArrayWidth, mCurrentPixelBlockArrayHeight) Then Return False
            End If

            Dim vValue As Object = Nothing
            vValue = mCurrentPixelBlockArray.GetValue(mCurrentPixelBlockArrayPositionX, mCurrentPixelBlockArrayPositionY)
            ' A non-numeric cell ends reading in the same way as running out of blocks.
            If IsNumeric(vValue) Then vNextValue = CDbl(vValue) Else Return False

            ' Position errechnen
            GetCurrentXY(mRasterCursor, mCurrentPixelBlockArrayPositionX, mCurrentPixelBlockArrayPositionY, vX, vY)

            ' Sonderfall, wenn die letzte Spalte  und letzte Reihe erreicht, dann werden die Variablen mCurrentPixelBlockArrayWidth, mCurrentPixelBlockArrayHeight == 0 
            If mCurrentPixelBlockArrayPositionX < mCurrentPixelBlockArrayWidth - 1 Then
                ' The position was computed before this advance, so X and Y belong to the value
                ' just returned. Example for a 3 x 2 block: reads go (0,0), (1,0), (2,0), (0,1),
                ' (1,1), (2,1), and only after the last read is the array dropped.
                mCurrentPixelBlockArrayPositionX += 1
            Else
                If mCurrentPixelBlockArrayPositionY < mCurrentPixelBlockArrayHeight - 1 Then
                    mCurrentPixelBlockArrayPositionX = 0
                    mCurrentPixelBlockArrayPositionY += 1
                Else
                    ' Dropping the array makes the next call fetch a new block from the cursor.
                    mCurrentPixelBlockArray = Nothing
                    mCurrentPixelBlockArrayPositionX = 0
                    mCurrentPixelBlockArrayPositionY = 0
                End If
            End If

            Return True

        Catch ex As Exception
            Console.WriteLine("Error in RasterReader.ReadNextValue()")
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' The point carries the block size in columns and rows. It is released in Finally once the
    ''' cursor exists.
    ''' </summary>
    Private Function CreateRasterCursor(vRaster As IRaster, vPixelBlockSizeX As Integer, vPixelBlockSizeY As Integer) As IRasterCursor
        Dim vPnt As ESRI.ArcGIS.Geodatabase.IPnt = Nothing
        Try
            With CType(vRaster, ESRI.ArcGIS.DataSourcesRaster.IRaster2)
                vPnt = New ESRI.ArcGIS.Geodatabase.Pnt
                vPnt.X = vPixelBlockSizeX
                vPnt.Y = vPixelBlockSizeY
                Return .CreateCursorEx(vPnt)
            End With
        Catch ex As Exception
            Throw ex
        Finally
            ComReleaser.ReleaseCOMObject(vPnt)
            vPnt = Nothing
        End Try
    End Function

    Private Function ReadNextPixelBlockArray(ByRef vCurrentPixelBlockArray As System.Array, ByRef vCurrentPixelBlockArrayWidth As Integer, ByRef vCurrentPixelBlockArrayHeight As Integer) As Boolean
        Dim vPixelBlock As ESRI.ArcGIS.DataSourcesRaster.IPixelBlock3 = Nothing
        Try
            ' A newly created cursor already points at its first block, so Next is called only
            ' from the second block on. Next returning False marks the end of the raster.
            If mRasterCursor Is Nothing Then
                mRasterCursor = CreateRasterCursor(mRaster, mPixelBlockSizeX, mPixelBlockSizeY)
            Else
                If Not mRasterCursor.Next() Then Return False
            End If

            vPixelBlock = CType(mRasterCursor.PixelBlock, ESRI.ArcGIS.DataSourcesRaster.IPixelBlock3)
            ' The size is read from the block itself, so ReadNextValue walks the block's actual
            ' size rather than the requested one.
            vCurrentPixelBlockArrayWidth = vPixelBlock.Width
            vCurrentPixelBlockArrayHeight = vPixelBlock.Height
            ' Taken before the Finally block releases the pixel block.
            vCurrentPixelBlockArray = CType(vPixelBlock.PixelData(mBandNumber), System.Array)

            Return True

        Catch ex As Exception
            Throw
        Finally
            ComReleaser.ReleaseCOMObject(vPixelBlock)
            vPixelBlock = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Die aktuelle Position aus vRasterCursor und der Position im PixelBlock ermitteln
    ''' </summary>
    Private Sub GetCurrentXY(vRasterCursor As IRasterCursor, vCurrentPixelBlockArrayPositionX As Integer, vCurrentPixelBlockArrayPositionY As Integer, ByRef vX As Integer, ByRef vY As Integer)
        Dim vPnt As IPnt = Nothing
        Try
            ' TopLeft is the current block's upper-left pixel in raster column and row; the
            ' in-block offset is added to it. Example: a block at (1024, 0) with offset (2, 1)
            ' gives (1026, 1).
            vPnt = vRasterCursor.TopLeft

            ' Suche nach der aktuellen RasterPosition
            Dim vTopLeftX As Integer = CInt(System.Math.Round(vPnt.X))
            Dim vTopLeftY As Integer = CInt(System.Math.Round(vPnt.Y))

            ' Aktuelle Position
            vX = vTopLeftX + vCurrentPixelBlockArrayPositionX
            vY = vTopLeftY + vCurrentPixelBlockArrayPositionY

        Catch ex As Exception
            Throw
        Finally
            ComReleaser.ReleaseCOMObject(vPnt)
            vPnt = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Die Breite und Hoehe ermitteln.
    ''' </summary>
    Public Sub GetWidthHeight(vRaster As IRaster, ByRef vWidth As Integer, ByRef vHeight As Integer)
        ' A Nothing raster leaves vWidth and vHeight unchanged. A raster without IRasterProps
        ' yields 0 and 0.
        If vRaster Is Nothing Then
            Exit Sub
        End If

        Dim vIRasterProps As ESRI.ArcGIS.DataSourcesRaster.IRasterProps = Nothing

        Try
            If TypeOf vRaster Is ESRI.ArcGIS.DataSourcesRaster.IRasterProps Then
                vIRasterProps = CType(vRaster, ESRI.ArcGIS.DataSourcesRaster.IRasterProps)
                vWidth = vIRasterProps.Width
                vHeight = vIRasterProps.Height
            Else
                vWidth = 0 : vHeight = 0
            End If

        Catch ex As Exception
            Throw ex
        Finally
            vIRasterProps = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Only an array-valued NoDataValue is used, indexed directly by vRasterBand. A missing raster,
    ''' a raster without IRasterProps, or any other value shape gives Nothing.
    ''' </summary>
    Public Shared Function GetNoDataValue(vRaster As IRaster, vRasterBand As Integer) As Object
        If vRaster Is Nothing Then
            Return Nothing
        End If
        Try
            If TypeOf vRaster Is ESRI.ArcGIS.DataSourcesRaster.IRasterProps Then
                Dim vNoDataValue As Object = CType(vRaster, ESRI.ArcGIS.DataSourcesRaster.IRasterProps).NoDataValue
                If TypeOf vNoDataValue Is System.Array Then
                    Return CType(vNoDataValue, System.Array).GetValue(vRasterBand)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The cursor is released before the raster it was created from. Later calls do nothing
        ' because disposedValue is set.
        If Not Me.disposedValue Then
            If disposing Then
                ComReleaser.ReleaseCOMObject(mRasterCursor) : mRasterCursor = Nothing
                ComReleaser.ReleaseCOMObject(mRaster) : mRaster = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
