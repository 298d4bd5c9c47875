''' <summary>
''' Error log of the program: CreateSOMLrnFile.log in the program's folder.
''' </summary>
Public Class Logfile

    ''' <summary>
    ''' Appends one line: date and time, the message and the exception's message.
    ''' </summary>
    Public Shared Sub toFile(vMessage As String, ex As Exception)
        Dim vLine As String = Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & vMessage & vbTab & ex.Message & Environment.NewLine
        IO.File.AppendAllText(IO.Path.Combine(AppContext.BaseDirectory, "CreateSOMLrnFile.log"), vLine)
    End Sub

End Class
