' Writes a tab-separated text file: four header lines describing the columns, then one line per
' pixel holding a running ID, X, Y, Z and one value per input raster. The constructor opens the
' file and writes the header at once. Write appends data lines and flushes every mFlushLength
' lines. Dispose closes the stream, which writes out any lines still buffered.
Imports System.IO

Public Class SOMInputFileWriter
    Implements IDisposable

    ''' <summary>
    ''' Für Dateien
    ''' Definiert, ob die Datei neu angelegt (Create) oder zum
    ''' schreiben geöffnet wird (Append)
    ''' </summary>
    Public Enum FileMode
        ''' <summary>
        ''' The values equal the System.IO.FileMode members, so the constructor can cast straight
        ''' across.
        ''' </summary>
        Create = System.IO.FileMode.Create
        Append = System.IO.FileMode.Append
    End Enum

    Private mFullFileName As String
    Private mStreamWriter As StreamWriter
    Private mFlushLength As Integer
    Private mFlushCounter As Integer
    ''' <summary>
    ''' Forlaufend die SOM-Zeilen nummerieren
    ''' </summary>
    Private mCounterID As Integer

    Public Sub New(vFullFileName As String, vFileMode As FileMode, vFlushLength As Integer, vPixelCount As Integer, vMIDCount As Integer, aInputRasters As List(Of String))
        mFullFileName = vFullFileName
        mFlushLength = vFlushLength
        ' WriteHeader runs in both modes, so Append writes a new header after any existing
        ' content.
        mStreamWriter = New StreamWriter(File.Open(vFullFileName, CType(vFileMode, System.IO.FileMode), FileAccess.Write))
        WriteHeader(vPixelCount, vMIDCount, aInputRasters)
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If mStreamWriter IsNot Nothing Then
                    mStreamWriter.Close() : mStreamWriter.Dispose() : mStreamWriter = Nothing
                End If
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

    Public Sub Write(vX As Integer, vY As Integer, vZ As Integer, vValue As List(Of Double))
        Dim vLine As String
        Try
            ' The ID starts at 0 and rises by one per line.
            vLine = mCounterID.ToString & vbTab & vX.ToString & vbTab & vY.ToString & vbTab & vZ.ToString
            mCounterID += 1
            For i As Integer = 0 To vValue.Count - 1
                ' ToString uses the current culture, so a decimal comma is replaced by a dot: 1,5
                ' becomes 1.5.
                vLine &= vbTab & vValue(i).ToString().Replace(",", ".")
            Next
            mFlushCounter += 1
            mStreamWriter.WriteLine(vLine)
            ' A flush length of 0 or less flushes after every line, because the counter is at
            ' least 1 here.
            If mFlushCounter >= mFlushLength Then
                mStreamWriter.Flush()
                mFlushCounter = 0
            End If
        Catch ex As Exception
            Throw New Exception("Error while writing value '" & vValue.ToString & "' to file " & mFullFileName & ": " & ex.Message)
        End Try
    End Sub

    Private Sub WriteHeader(vPixelCount As Integer, vMIDCount As Integer, aInputRasters As List(Of String))
        Try
            Dim vLine As String

            vLine = "%" & vPixelCount.ToString
            mStreamWriter.WriteLine(vLine)
            ' The column count is the value columns plus four for ID, X, Y and Z; two rasters give
            ' %6.
            vLine = "%" & (vMIDCount + 4).ToString
            mStreamWriter.WriteLine(vLine)
            vLine = "%" & vbTab & "9" & vbTab & "0" & vbTab & "0" & vbTab & "0"
            For i As Integer = 1 To vMIDCount
                vLine = vLine & vbTab & "1"
            Next
            mStreamWriter.WriteLine(vLine)
            vLine = "ID" & vbTab & "X" & vbTab & "Y" & vbTab & "Z"
            For i As Integer = 1 To vMIDCount
                ' Each name is the raster's file name followed by its 1-based index, so a.tif and
                ' b.tif give a.tif1 and b.tif2. aInputRasters must hold at least vMIDCount
                ' entries.
                vLine = vLine & vbTab & GetFileName(aInputRasters(i - 1)) & i.ToString()
            Next
            mStreamWriter.WriteLine(vLine)
            ' Flushed at once so the header reaches the file before any data line.
            mStreamWriter.Flush()

        Catch ex As Exception
            Throw New Exception("Error while writing header to file " & mFullFileName & ": " & ex.Message)
        End Try
    End Sub

    Private Function GetFileName(vFilePath As String) As String
        Return Path.GetFileName(vFilePath)
    End Function

End Class
