''' <summary>
''' Keeps two tables of 32769 16-bit color values indexed by item ID: Colors, loaded from a chosen
''' file and editable, and OrgColors, loaded from a reference copy under Import in the current
''' directory. Save and SaveAs write only Colors, in index order.
''' </summary>
Public Class CRadarCol
    Dim Colors(32768) As Short
    Dim OrgColors(32768) As Short

    ''' <summary>
    ''' Both reads reuse one file number, freed by the first FileClose; each FileGet into a Short
    ''' reads two bytes in binary mode.
    ''' </summary>
    Sub New(ByVal FullPath As String)
        Dim file As Integer
        Dim i As Integer

        file = FreeFile()
        FileOpen(file, FullPath, OpenMode.Binary)

        For i = 0 To 32768
            FileGet(file, Colors(i))
        Next
        FileClose(file)

        FileOpen(file, System.Environment.CurrentDirectory & "\Import\default_uo_files\radarcol.mul", OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
        For i = 0 To 32768
            FileGet(file, OrgColors(i))
        Next
        FileClose(file)
    End Sub

    Sub New()
        Me.New(CServer.PathUO & "/radarcol.mul")
    End Sub

    ''' <summary>
    ''' ItemID must lie in 0 to 32768; other values throw from the array.
    ''' </summary>
    ReadOnly Property GetOriginalColor(ByVal ItemID As Integer) As Short
        Get
            Return OrgColors(ItemID)
        End Get
    End Property

    Sub SetColor(ByVal ItemID As Integer, ByVal Color As Short)
        Colors(ItemID) = Color
    End Sub

    Function GetColor(ByVal ItemID As Integer) As Short
        Return Colors(ItemID)
    End Function

    Sub Save()
        Dim stream As Integer

        stream = FreeFile()
        FileOpen(stream, CServer.PathUO & "\radarcol.mul", OpenMode.Binary)
        Dim c As Short
        For Each c In Colors
            FilePut(stream, c)
        Next
        FileClose(stream)
    End Sub

    Sub SaveAs(ByVal fullpath As String)
        Dim stream As Integer
        Dim x As Integer

        stream = FreeFile()
        FileOpen(stream, fullpath, OpenMode.Binary)
        Dim c As Short
        For Each c In Colors
            FilePut(stream, c)
            x += 1
        Next
        FileClose(stream)
    End Sub
End Class
