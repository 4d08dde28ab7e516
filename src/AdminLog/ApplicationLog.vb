Imports System.IO

Namespace AdminLog
    ''' <summary>
    ''' Appends decoding errors to a dated file in the Log folder beside the running program.
    ''' </summary>
    Public Class ApplicationLog
        Public Shared Sub WriteErrorLog(ex As Exception)
            Dim folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Log")
            Directory.CreateDirectory(folder)
            File.AppendAllText(Path.Combine(folder, $"Error_{Now:yyyyMMdd}.log"), $"{Now:yyyy-MM-dd HH:mm:ss.fff} {ex}{vbCrLf}")
        End Sub
    End Class
End Namespace
