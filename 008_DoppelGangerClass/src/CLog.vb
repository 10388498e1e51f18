''' <summary>
''' Writes an error message to the console and appends it to a per-day file named logs\log plus the
''' date under the current directory. Each line starts with a 12-hour time, followed by the script
''' file name and line when a sender is given.
''' </summary>
Public Class CLog
    Public Shared Sub Log(ByVal sender As CScriptFile, ByVal line As Integer, ByVal msg As String)

        If sender Is Nothing Then
            System.Console.WriteLine(Date.Now.ToString("hh:mm:ss") & ": - ERROR -> " & msg)
        Else
            System.Console.WriteLine(Date.Now.ToString("hh:mm:ss") & ":(" & sender.FullPath.Name & ", line " & line & ") - ERROR -> " & msg)
        End If

        Dim file As Integer = FreeFile()
        FileOpen(file, Environment.CurrentDirectory + "\logs\log" + Date.Now.ToString("yyyy-MM-dd") + ".log", OpenMode.Append)
        If sender Is Nothing Then
            PrintLine(file, Date.Now.ToString("hh:mm:ss") & ": ERROR -> " & msg)
        Else
            PrintLine(file, Date.Now.ToString("hh:mm:ss") & ":(" & sender.FullPath.Name & ", line " & line & ") - ERROR -> " & msg)
        End If
        FileClose(file)
    End Sub
End Class
