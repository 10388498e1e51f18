''' <summary>
''' Fills Colors with 16-bit entries read in sequence from radarcol.mul in the client folder when
''' constructed; Save writes the whole array back from the start of that file in the same order.
''' </summary>
Public Class CRadarCol

    ''' <summary>
    ''' The upper bound 32768 gives 32769 entries, one for each pass of the loops in New and Save.
    ''' </summary>
    Private Colors(32768) As Short

    Public Sub New()

        Dim FileHandle As Integer

        FileHandle = FreeFile()
        FileOpen(FileHandle, CServer.PathUO & "/radarcol.mul", OpenMode.Binary)
        For i As Integer = 0 To 32768
            FileGet(FileHandle, Colors(i), -1)
        Next
        FileClose(FileHandle)

    End Sub

    Public Sub Save()

        Dim FileHandle As Integer

        FileHandle = FreeFile()
        FileOpen(FileHandle, CServer.PathUO & "/radarcol.mul", OpenMode.Binary)
        For Each Color As Short In Colors
            FilePut(FileHandle, Color, -1)
        Next
        FileClose(FileHandle)

    End Sub

End Class
