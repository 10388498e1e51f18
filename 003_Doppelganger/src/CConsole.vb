''' <summary>
''' Writes each message to the console and appends it to logs\logs.txt under the current directory,
''' opening and closing the file for every line. Log adds an unpadded hour:minute:second prefix, so
''' 9:05:03 appears as 9:5:3, and DEBUG_ERR adds an ERROR marker on top of Log.
''' </summary>
Public Class CConsole

    Public Sub WriteLine(ByVal str As String)
        Dim idx As Integer = FreeFile()
        FileOpen(idx, Environment.CurrentDirectory + "\logs\logs.txt", OpenMode.Append)
        PrintLine(idx, str)
        FileClose(idx)
        Console.WriteLine(str)
    End Sub

    Public Sub Log(ByVal str As String)
        WriteLine(DateTime.Now.Hour & ":" & DateTime.Now.Minute & ":" & DateTime.Now.Second & ":" & str)
    End Sub

    Public Sub PassLine()
        WriteLine("")
    End Sub

    Public Sub DEBUG_ERR(ByVal str As String)
        Log("ERROR:" & str)
    End Sub


End Class
