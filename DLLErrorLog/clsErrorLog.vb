Public Class clsErrorLog

    ''' <summary>
    ''' Appends the time, the message and the exception to ErrorLog.txt beside the running program.
    ''' </summary>
    Public Sub errLog(ByVal ex As Exception, ByVal sMessage As String)
        Dim lsFile As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ErrorLog.txt")
        IO.File.AppendAllText(lsFile, Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & sMessage & " " & ex.ToString() & Environment.NewLine)
    End Sub

End Class
