' Reads and writes a verdata file laid out as one leading Int32 count followed by that many
' records of five Int32 fields each. The constructor fills VerdataData from the file. Save writes
' the records back into the existing file, and SaveAs copies the file and rewrites both the count
' and the records. The shared helpers read the record table from any path and fetch the raw bytes
' of one record from a data file.
Imports System.Runtime.CompilerServices
Imports System, System.IO
Imports Ultima
Public Class CVerdata
    Public Structure TVerdataInfo
        Dim FileID As Integer
        Dim Block As Integer
        Dim Position As Integer
        Dim Size As Integer
        Dim Various As Integer
    End Structure

    ''' <summary>
    ''' Members count from 0, so Art is 4, which is the value GetHandledArt filters on. TileData
    ''' jumps to 30, and AnimData follows as 31.
    ''' </summary>
    Enum FileID
        Map0
        Statidx
        Statics
        ArtIdx
        Art
        AnimIdx
        AnimMul
        SoundIdx
        Sound
        TexIdx
        TexMap
        GumpIdx
        GumpArt
        MultiIdx
        Multi
        SkillsIdx
        Skills
        TileData = 30
        AnimData
    End Enum

    ''' <summary>
    ''' The array starts empty and stays empty when the constructor finds no file.
    ''' </summary>
    Public VerdataData(-1) As TVerdataInfo
    Private xEntriesCount As Integer

    Public Function GetHandledArt() As ArrayList
        Dim List As New ArrayList
        For Each entry As TVerdataInfo In VerdataData
            If entry.FileID = 4 Then
                ' The result is the block number minus &H4000; for example, a Block of &H4005
                ' yields art index 5.
                List.Add(entry.Block - &H4000)
            End If
        Next
        Return List
    End Function
    Public Sub Save()
        If Not System.IO.File.Exists(CServer.PathUO & "\verdata.mul") Then Exit Sub
        Dim xFileID As Integer = FreeFile()
        FileOpen(xFileID, CServer.PathUO & "\verdata.mul", OpenMode.Binary)
        ' This reads the count only to move past the leading four bytes, so the records overwrite
        ' the old ones in place. The stored count itself is not rewritten.
        FileGet(xFileID, xEntriesCount)
        For Each entry As TVerdataInfo In VerdataData
            FilePut(xFileID, entry)
        Next
        FileClose(xFileID)
    End Sub

    Public Sub SaveAs(ByVal oldpath As String, ByVal newpath As String)
        ' The copy happens only when the paths differ, because File.Copy onto the same path
        ' throws. The count is then rewritten from the current array length.
        If oldpath <> newpath Then IO.File.Copy(oldpath, newpath, True)
        Dim xFileID As Integer = FreeFile()
        FileOpen(xFileID, newpath, OpenMode.Binary)
        xEntriesCount = VerdataData.Length
        FilePut(xFileID, xEntriesCount)
        For Each entry As TVerdataInfo In VerdataData
            FilePut(xFileID, entry)
        Next
        FileClose(xFileID)
    End Sub

    Public Shared Function GetVerdataInfo(ByVal verdataPath As String) As TVerdataInfo()

        Dim verdataEntries(-1) As TVerdataInfo
        Dim xFileID As Integer = FreeFile()
        FileOpen(xFileID, verdataPath, OpenMode.Binary)

        Dim entries As Integer


        FileGet(xFileID, entries)


        ' A stored count of zero makes the bound -1, which gives an empty array and skips the
        ' loop.
        ReDim Preserve verdataEntries(entries - 1)
        Dim i As Integer
        For i = 0 To entries - 1
            Dim xTverdata As New TVerdataInfo
            FileGet(xFileID, xTverdata)


            verdataEntries(i) = xTverdata
        Next

        FileClose(xFileID)

        Return verdataEntries
    End Function

    Public Shared Function GetData(ByVal idx As TVerdataInfo, ByVal mulPath As String) As Byte()

        ' The buffer is sized to the entry's Size. FileGet fills the whole array, and Seek's
        ' 1-based position explains the +1.
        Dim tempBwh(idx.Size - 1) As Byte

        Dim xfileid As Integer = FreeFile()
        FileOpen(xfileid, mulPath, OpenMode.Binary)
        Seek(xfileid, idx.Position + 1)
        FileGet(xfileid, tempBwh)

        FileClose(xfileid)

        Return tempBwh
    End Function

    Public Shared Sub PatchVerdata(ByVal UOPath As String, ByVal verdataPath As String)
        Dim verdataInfo() As TVerdataInfo = GetVerdataInfo(verdataPath)

        Dim entry As TVerdataInfo


        For Each entry In verdataInfo
        Next

    End Sub

    Sub New(ByVal FullPath As String)
        ' If the file is missing, VerdataData stays empty and the count stays zero.
        If Not IO.File.Exists(FullPath) Then Exit Sub
        Dim xFileID As Integer = FreeFile()
        FileOpen(xFileID, FullPath, OpenMode.Binary)
        FileGet(xFileID, xEntriesCount)
        ReDim Preserve VerdataData(xEntriesCount - 1)
        Dim i As Integer
        For i = 0 To xEntriesCount - 1
            Dim xTVerdata As New TVerdataInfo
            FileGet(xFileID, xTVerdata)
            VerdataData(i) = xTVerdata
        Next
        FileClose(xFileID)
    End Sub

    Sub New()
        MyClass.New(CServer.PathUO & "\verdata.mul")
    End Sub

End Class
