''' <summary>
''' Runs Program.Main end to end on small grids in a temporary folder and checks both the exit code
''' and the .lrn file that Main writes.
''' </summary>
Public Class ProgramTests
    Inherits TempFolderTest

    <Fact>
    Public Sub MainWritesTheLrnFileOfMaskAndInputsGivenByRelativePaths()
        WriteAsc("mask.asc", "1 -9999 1", "1 1 1", "-9999 1 1")
        WriteAsc("a.asc", "1 2 3", "4 5 6", "7 8 9")
        WriteAsc("b.asc", "0.5 1.5 2.5", "3.5 4.5 5.5", "6.5 7.5 8.5")
        Dim vCurrent As String = Directory.GetCurrentDirectory()
        ' Main resolves relative paths against the current directory, so the test moves into the
        ' folder and restores the old one even when Main throws.
        Directory.SetCurrentDirectory(Folder)
        Try
            Assert.Equal(0, Program.Main({"out.lrn", "mask.asc", "a.asc", "b.asc"}))
        Finally
            Directory.SetCurrentDirectory(vCurrent)
        End Try
        ' The mask's -9999 cells at (1,0) and (0,2) are left out, so 7 of the 9 pixels get IDs 0
        ' to 6, which gives %7.
        Assert.Equal(Lines("%7", "%6", "%|9|0|0|0|1|1", "ID|X|Y|Z|a.asc1|b.asc2",
                           "0|0|0|0|1|0.5", "1|2|0|0|3|2.5", "2|0|1|0|4|3.5", "3|1|1|0|5|4.5",
                           "4|2|1|0|6|5.5", "5|1|2|0|8|7.5", "6|2|2|0|9|8.5"),
                     File.ReadAllLines(Path.Combine(Folder, "out.lrn")))
    End Sub

    <Fact>
    Public Sub TooFewArgumentsReturnOne()
        Assert.Equal(1, Program.Main({"out.lrn", "mask.asc"}))
    End Sub

End Class
