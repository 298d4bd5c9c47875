''' <summary>
''' Checks that RasterReader returns every cell of a 3 by 3 grid exactly once with the right column
''' and row, and that a call after the end still returns False.
''' </summary>
Public Class RasterReaderTests
    Inherits TempFolderTest

    Private Shared Function ReadAll(vReader As RasterReader) As List(Of String)
        Dim vX, vY As Integer
        Dim vValue As Double
        Dim vCells As New List(Of String)
        While vReader.ReadNextValue(vX, vY, vValue)
            vCells.Add($"{vX},{vY}={vValue}")
        End While
        Assert.False(vReader.ReadNextValue(vX, vY, vValue))
        Return vCells
    End Function

    <Fact>
    Public Sub DefaultBlocksGiveEveryCellOnceRowByRow()
        Using vReader As New RasterReader(WriteAsc("r.asc", "1 2 3", "4 5 6", "7 8 9"), 0, RasterReader.BlockSizeType.Default)
            Assert.Equal({"0,0=1", "1,0=2", "2,0=3", "0,1=4", "1,1=5", "2,1=6", "0,2=7", "1,2=8", "2,2=9"}, ReadAll(vReader))
        End Using
    End Sub

    <Fact>
    Public Sub SmallBlocksGoBlockByBlockWithRightPositions()
        Using vReader As New RasterReader(WriteAsc("r.asc", "1 2 3", "4 5 6", "7 8 9"), 0, 2, 2)
            ' With 2 by 2 blocks, the four cells of the top-left block come first, then the
            ' one-column block cut at column 2, then the bottom row; positions stay right though
            ' the order is not row by row.
            Assert.Equal({"0,0=1", "1,0=2", "0,1=4", "1,1=5", "2,0=3", "2,1=6", "0,2=7", "1,2=8", "2,2=9"}, ReadAll(vReader))
        End Using
    End Sub

End Class
