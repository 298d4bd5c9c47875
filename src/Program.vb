''' <summary>
''' Start of CreateSOMLrnFile: writes the SOM learning file (.lrn) of a mask raster and input rasters.
''' </summary>
Public Module Program

    Public Function Main(args As String()) As Integer
        If args.Length < 3 Then
            Console.WriteLine("Usage: CreateSOMLrnFile <output .lrn file> <mask raster> <input raster> [<input raster> ...]")
            Return 1
        End If
        Try
            ' Raster.OpenRaster splits a full path into folder and file name.
            Dim vMask As String = IO.Path.GetFullPath(args(1))
            Dim vInputs As List(Of String) = args.Skip(2).Select(Function(a) IO.Path.GetFullPath(a)).ToList()

            ' First pass: the mask's pixels that are not NoData give the header's pixel count.
            Dim vPixelCount As Integer
            Using vReader As New RasterReaderMultipleWithMask(vMask, 0, RasterReader.BlockSizeType.Default)
                vPixelCount = ReadPixels(vReader, Nothing)
            End Using

            Dim vRows As Integer
            Using vWriter As New SOMInputFileWriter(args(0), SOMInputFileWriter.FileMode.Create, 1000, vPixelCount, vInputs.Count, vInputs),
                  vReader As New RasterReaderMultipleWithMask(vMask, 0, RasterReader.BlockSizeType.Default)
                For Each vInput As String In vInputs
                    vReader.SetRaster(vInput, 0)
                Next
                vRows = ReadPixels(vReader, Sub(vX, vY, vValues) vWriter.Write(vX, vY, 0, vValues))
            End Using

            Console.WriteLine(vRows & " rows written to " & args(0))
            Return 0
        Catch ex As Exception
            Console.WriteLine("Error: " & ex.Message)
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Reads to the end of the mask, hands each pixel that is not NoData to vOnPixel and returns
    ''' how many there were.
    ''' </summary>
    Private Function ReadPixels(vReader As RasterReaderMultipleWithMask, vOnPixel As Action(Of Integer, Integer, List(Of Double))) As Integer
        Dim vX, vY As Integer
        Dim vValues As List(Of Double) = Nothing
        Dim vCount As Integer = 0
        Do
            Select Case vReader.ReadNextValue(vX, vY, vValues)
                Case RasterReaderMultipleWithMask.ReadNextValueResult.OK
                    vOnPixel?.Invoke(vX, vY, vValues)
                    vCount += 1
                Case RasterReaderMultipleWithMask.ReadNextValueResult.EndOfFile
                    Return vCount
            End Select
        Loop
    End Function

End Module
