''' <summary>
''' Reads a two-by-two mask together with two input grids to check what ReadNextValue returns for
''' each cell.
''' </summary>
Public Class RasterReaderMultipleWithMaskTests
    Inherits TempFolderTest

    <Fact>
    Public Sub MaskNoDataIsSkippedAndInputsStayInStep()
        Dim vResults As New List(Of String)
        Using vReader As New RasterReaderMultipleWithMask(WriteAsc("mask.asc", "1 -9999", "1 1"), 0, RasterReader.BlockSizeType.Default)
            vReader.SetRaster(WriteAsc("a.asc", "1 2", "3 4"), 0)
            vReader.SetRaster(WriteAsc("b.asc", "5 6", "7 8"), 0)
            Dim vX, vY As Integer
            Dim vValues As List(Of Double) = Nothing
            Dim vResult As RasterReaderMultipleWithMask.ReadNextValueResult
            Do
                vResult = vReader.ReadNextValue(vX, vY, vValues)
                vResults.Add($"{vResult} {vX},{vY} {String.Join(" ", vValues)}")
            Loop Until vResult = RasterReaderMultipleWithMask.ReadNextValueResult.EndOfFile
        End Using
        ' Mask cell (1,0) is not dropped; it comes back as IsNodata with no values. Each OK cell
        ' lists a.asc then b.asc in the order they were passed to SetRaster, and EndOfFile reports
        ' position 0,0.
        Assert.Equal({"OK 0,0 1 5", "IsNodata 1,0 ", "OK 0,1 3 7", "OK 1,1 4 8", "EndOfFile 0,0 "}, vResults)
    End Sub

End Class
