' Loads a text file into an ArrayList, one entry per line after RemoveComments and trimming; the
' integer variant passes each entry through HexaToNumeric first.
Namespace Scripts
Public Class CArray

    Public Shared Function GetArrayFromFile(ByVal path As String) As ArrayList
        Dim Array As New Arraylist

        Dim currentCode As String
        Dim filenumber As Integer = FreeFile()
        FileOpen(filenumber, path, OpenMode.Input)
        While Not EOF(filenumber)
            currentCode = RemoveComments(LineInput(filenumber)).Trim
            ' Lines left empty add nothing, so list indexes need not match file line numbers.
            If currentCode <> "" Then Array.Add(currentCode)
        End While
        FileClose(filenumber)
        Return Array
    End Function


    Public Shared Function GetIntArrayFromFile(ByVal path As String) As ArrayList
        Dim Array As New ArrayList

        Dim currentCode As String
        Dim filenumber As Integer = FreeFile()
        FileOpen(filenumber, path, OpenMode.Input)
        While Not EOF(filenumber)
            currentCode = RemoveComments(LineInput(filenumber)).Trim
            If currentCode <> "" Then Array.Add(HexaToNumeric(currentCode))
        End While
        FileClose(filenumber)
        Return Array
    End Function



End Class
End Namespace
