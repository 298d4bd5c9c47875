''' <summary>
''' Checks the .lrn text that SOMInputFileWriter writes, in Create mode under a German culture and
''' in Append mode over an existing file.
''' </summary>
Public Class SOMInputFileWriterTests
    Inherits TempFolderTest

    <Fact>
    Public Sub WritesHeaderThenRowsWithDecimalPoints()
        Dim vFile As String = Path.Combine(Folder, "out.lrn")
        Dim vCulture As CultureInfo = CultureInfo.CurrentCulture
        ' Under de-DE, 1.5 would print as 1,5 if the writer used the current culture, so this
        ' proves it writes decimal points.
        CultureInfo.CurrentCulture = New CultureInfo("de-DE")
        Try
            Using vWriter As New SOMInputFileWriter(vFile, SOMInputFileWriter.FileMode.Create, 1, 2, 2, New List(Of String) From {"/x/a.asc", "/y/a.asc"})
                vWriter.Write(3, 4, 0, New List(Of Double) From {1.5, -2})
                vWriter.Write(5, 6, 0, New List(Of Double) From {0, 7.25})
            End Using
        Finally
            CultureInfo.CurrentCulture = vCulture
        End Try
        ' Both inputs are named a.asc, so the header keeps only the file name and tells them apart
        ' by the suffixes 1 and 2; IDs count from 0, and Z is the 0 given to Write.
        Assert.Equal(Lines("%2", "%6", "%|9|0|0|0|1|1", "ID|X|Y|Z|a.asc1|a.asc2", "0|3|4|0|1.5|-2", "1|5|6|0|0|7.25"), File.ReadAllLines(vFile))
    End Sub

    <Fact>
    Public Sub AppendKeepsWhatWasThere()
        Dim vFile As String = Path.Combine(Folder, "out.lrn")
        File.WriteAllLines(vFile, {"old"})
        Using vWriter As New SOMInputFileWriter(vFile, SOMInputFileWriter.FileMode.Append, 1000, 1, 1, New List(Of String) From {"a.asc"})
            vWriter.Write(0, 0, 0, New List(Of Double) From {9})
        End Using
        ' Append leaves the old line in place and writes a complete new header below it, with %5
        ' for one input against %6 for two.
        Assert.Equal(Lines("old", "%1", "%5", "%|9|0|0|0|1", "ID|X|Y|Z|a.asc1", "0|0|0|0|9"), File.ReadAllLines(vFile))
    End Sub

End Class
