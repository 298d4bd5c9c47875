''' <summary>
''' RasterReaderMultipleWithMask
''' Einlesen mehrerer Raster in eine Kachel
''' The mask reader drives the iteration, and every input reader advances by exactly one
''' pixel per mask pixel. Input positions are never compared with mask positions, so values
''' line up only when every raster has the mask's dimensions.
''' </summary>
Public Class RasterReaderMultipleWithMask
    Implements IDisposable

    Private mMaskReader As RasterReader
    Private mRasterReaders As List(Of RasterReader)

    Public Sub New(vMaskFullpath As String, vBandNumber As Integer, vBlockSizeType As RasterReader.BlockSizeType)
        ' Mask-Raster öffnen
        mMaskReader = New RasterReader(vMaskFullpath, vBandNumber, vBlockSizeType)
        mRasterReaders = New List(Of RasterReader)
    End Sub

    Public Sub New(vMaskFullpath As String, vBandNumber As Integer, vPixelBlockSizeX As Integer, vPixelBlockSizeY As Integer)
        ' Mask-Raster öffnen
        mMaskReader = New RasterReader(vMaskFullpath, vBandNumber, vPixelBlockSizeX, vPixelBlockSizeY)
        mRasterReaders = New List(Of RasterReader)
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If mMaskReader IsNot Nothing Then
                    mMaskReader.Dispose() : mMaskReader = Nothing
                End If
                If mRasterReaders IsNot Nothing Then
                    For i As Integer = 0 To mRasterReaders.Count - 1
                        mRasterReaders(i).Dispose() : mRasterReaders(i) = Nothing
                    Next
                    mRasterReaders = Nothing
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

    ''' <summary>
    ''' Neues Raster als Datenquelle eintragen
    ''' </summary>
    Public Sub SetRaster(vRasterFullpath As String, vBandNumber As Integer)
        ' Inputs use the mask's block size, so all readers walk their pixels in the same
        ' order.
        Try
            ' Datenquelle hinzufügen:
            mRasterReaders.Add(New RasterReader(vRasterFullpath, vBandNumber, mMaskReader.PixelBlockSizeX, mMaskReader.PixelBlockSizeY))
        Catch ex As Exception
            Console.WriteLine("SetRaster() error für " & vRasterFullpath)
            Throw ex
        End Try
    End Sub
    Public Enum ReadNextValueResult : OK : IsNodata : EndOfFile : End Enum
    ''' <summary>
    ''' Liefert alle Werte der Rasterkacheln (vNextValue) einer Position (vX,vY).
    ''' ReadNextValue gibt es auch in RasterReader, wird aber hier als eigene Routine ausgerollt 
    ''' </summary>
    ''' <returns>EndOfFile, IsNodata oder OK</returns>
    Public Function ReadNextValue(ByRef vX As Integer, ByRef vY As Integer, ByRef vNextValue As List(Of Double)) As ReadNextValueResult
        Dim vNextMaskValue As Double
        Try
            ' Starts empty, so on EndOfFile and IsNodata the caller gets an empty list.
            vNextValue = New List(Of Double)

            ' MaskValue ermitteln
            Dim vOK As Boolean = mMaskReader.ReadNextValue(vX, vY, vNextMaskValue)
            Dim vValues As New List(Of Double)

            ' Inputs are read before the end and NoData checks. This keeps them in step with
            ' the mask even for skipped pixels; moving the read below those returns would
            ' shift all later values.
            For i As Integer = 0 To mRasterReaders.Count - 1
                GetNextValueRaster(mRasterReaders(i), vValues)
            Next

            If Not vOK Then Return ReadNextValueResult.EndOfFile


            ' This is an exact comparison with the mask's NoData value. NoData in input
            ' rasters is passed through unchanged.
            If vNextMaskValue = mMaskReader.NoDataValue Then Return ReadNextValueResult.IsNodata
            vNextValue = vValues
            Return ReadNextValueResult.OK

        Catch ex As Exception
            Console.WriteLine("Error in RasterReaderMultipleWithMask.ReadNextValue(). " & ex.Message)
            Throw ex
        End Try
    End Function

    Private Sub GetNextValueRaster(vRasterReader As RasterReader, ByRef vNextValue As List(Of Double))
        Dim vX As Integer
        Dim vY As Integer
        Dim vValue As Double
        ' The result is ignored. When an input has no more pixels, or a value is not numeric,
        ' 0 is added.
        vRasterReader.ReadNextValue(vX, vY, vValue)
        vNextValue.Add(vValue)
    End Sub

End Class
