' Reports an error twice, on the console and as a line appended to a daily log file, adding the
' script file name and line number when a sender is given.
Namespace Scripts
Public Class CLog
    Public Shared Sub Log(ByVal sender As CScriptFile, ByVal line As Integer, ByVal msg As String)

        If sender Is Nothing Then
            Console.WriteLine(Date.Now.ToString("hh:mm:ss") & ": - ERROR -> " & msg)
        Else
            Console.WriteLine(Date.Now.ToString("hh:mm:ss") & ":(" & sender.FullPath.Name & ", line " & line & ") - ERROR -> " & msg)
        End If

        Dim filenumber As Integer = FreeFile()
        ' Append mode creates the day's file if it is absent, but the logs folder must already
        ' exist.
        FileOpen(filenumber, System.Environment.CurrentDirectory & "\logs\log" & _
                Date.Now.ToString("yyyy-MM-dd") & ".log", OpenMode.Append)
        If sender Is Nothing Then
            PrintLine(filenumber, Date.Now.ToString("hh:mm:ss") & ": ERROR -> " & msg)
        Else
            PrintLine(filenumber, Date.Now.ToString("hh:mm:ss") & ":(" & sender.FullPath.Name & ", line " & line & ") - ERROR -> " & msg)
        End If
        FileClose(filenumber)

    End Sub
End Class
End Namespace
