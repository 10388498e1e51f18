''' <summary>
''' Appends every message to logs/logs.txt under the working directory and echoes it to the console.
''' Log prefixes the current time, and DEBUG_ERR sends its text through Log with an ERROR: prefix.
''' </summary>
Public Class sConsole

    Public Shared Sub WriteLine(ByVal str As String)
        Dim FileHandle As Integer = FreeFile()
        FileOpen(FileHandle, Environment.CurrentDirectory & "/logs/logs.txt", OpenMode.Append)
        PrintLine(FileHandle, str)
        FileClose(FileHandle)
        Console.WriteLine(str)
    End Sub

    Public Shared Sub Log(ByVal str As String)
        WriteLine(DateTime.Now.ToString & ":" & str)
    End Sub

    Public Shared Sub PassLine()
        WriteLine("")
    End Sub

    Public Shared Sub DEBUG_ERR(ByVal str As String)
        Log("ERROR:" & str)
    End Sub

End Class
