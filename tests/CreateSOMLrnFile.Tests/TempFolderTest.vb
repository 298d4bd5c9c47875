''' <summary>
''' A fresh folder per test, deleted after it, and small ASCII grids written into it.
''' </summary>
Public MustInherit Class TempFolderTest
    Implements IDisposable

    Protected ReadOnly Folder As String = Directory.CreateTempSubdirectory("somlrn").FullName

    ''' <summary>Writes name.asc with lower-left corner (100, 200), cell size 10 and NoData -9999; rows top first.</summary>
    Protected Function WriteAsc(vName As String, ParamArray vRows As String()) As String
        Dim vFile As String = Path.Combine(Folder, vName)
        File.WriteAllLines(vFile, {"ncols " & vRows(0).Split(" "c).Length, "nrows " & vRows.Length,
                                   "xllcorner 100", "yllcorner 200", "cellsize 10", "NODATA_value -9999"}.Concat(vRows))
        Return vFile
    End Function

    ''' <summary>Expected file lines, with | for a tab.</summary>
    Protected Shared Function Lines(ParamArray vLines As String()) As String()
        Return vLines.Select(Function(l) l.Replace("|", vbTab)).ToArray()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Folder, True)
    End Sub

End Class
