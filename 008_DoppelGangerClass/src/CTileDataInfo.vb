Imports Ultima
Public Class CTileDataInfo
    Private xTileData As TileData
    Private xOrgTileData As TileData

    Public Sub New(ByVal fullpath As String)
        xTileData = New TileData(fullpath)
        ' The original table always comes from Import\default_uo_files under the current
        ' directory, not the client folder, so the working directory decides which file is read.
        xOrgTileData = New TileData(System.Environment.CurrentDirectory & "\Import\default_uo_files\tiledata.mul")
    End Sub

    Public Sub New()
        Me.New(CServer.PathUO & "\Tiledata.mul")
    End Sub

    ''' <summary>
    ''' Default property: obj(id) returns the unedited original entry, while GetTileData returns the
    ''' edited one.
    ''' </summary>
    Default Public ReadOnly Property GetOrgTileData(ByVal ItemID As Integer) As ItemData
        Get
            Return xOrgTileData.ItemTable(ItemID)
        End Get
    End Property
    Public Function GetTileData(ByVal ItemID As Integer) As ItemData
        Return xTileData.ItemTable(ItemID)
    End Function
    ''' <summary>
    ''' Only these fields are copied. ItemID must be within the range of ItemTable.
    ''' </summary>
    Public Sub SetTileData(ByVal ItemID As Integer, ByVal TileData As ItemData)
        xTileData.ItemTable(ItemID).m_anim = TileData.m_anim
        xTileData.ItemTable(ItemID).m_Flags = TileData.m_Flags
        xTileData.ItemTable(ItemID).m_Height = TileData.m_Height
        xTileData.ItemTable(ItemID).m_hue = TileData.m_hue
        xTileData.ItemTable(ItemID).m_Name = TileData.m_Name
        xTileData.ItemTable(ItemID).m_Quality = TileData.m_Quality
        xTileData.ItemTable(ItemID).m_Quantity = TileData.m_Quantity
        xTileData.ItemTable(ItemID).m_unknown1 = TileData.m_unknown1
        xTileData.ItemTable(ItemID).m_unknown2 = TileData.m_unknown2
        xTileData.ItemTable(ItemID).m_unknown3 = TileData.m_unknown3
        xTileData.ItemTable(ItemID).m_unknown4 = TileData.m_unknown4
        xTileData.ItemTable(ItemID).m_unknown5 = TileData.m_unknown5
        xTileData.ItemTable(ItemID).m_Weight = TileData.m_Weight
    End Sub

    Public Sub Save()
        Dim i As Integer
        Dim xFileID As Integer = FreeFile()
        ' Binary mode writes in place without truncating, so any bytes not rewritten below keep
        ' their old values.
        FileOpen(xFileID, CServer.PathUO & "\tiledata.mul", OpenMode.Binary)
        Dim block, index As Integer
        For i = 0 To &H3FFF
            block = i \ 32
            index = i Mod 32
            ' Records sit in blocks of 32 after a 4-byte block header, so each block is 4 + 32*37
            ' = 1188 bytes, starting at 428032. The +1 is for 1-based positions. Item 33 is block
            ' 1, index 1, at position 429262.
            Dim position As Integer = 428032 + (block * 1188) + 4 + (index * 37) + 1
            Seek(xFileID, position)
            Dim data As ItemData = xTileData.ItemTable(i)

            ' Write order must match the record layout, because reordering shifts every later
            ' field.
            FilePut(xFileID, data.m_Flags)
            FilePut(xFileID, data.m_Weight)
            FilePut(xFileID, data.m_Quality)
            FilePut(xFileID, data.m_unknown1)
            FilePut(xFileID, data.m_unknown2)
            FilePut(xFileID, data.m_Quantity)
            FilePut(xFileID, data.m_anim)
            FilePut(xFileID, data.m_unknown3)
            FilePut(xFileID, data.m_hue)
            FilePut(xFileID, data.m_unknown4)
            FilePut(xFileID, data.m_unknown5)
            FilePut(xFileID, data.m_Height)
            ' The name is a fixed 20-byte, zero-padded field. A name longer than 20 characters
            ' throws IndexOutOfRangeException. A character whose Asc value exceeds 255 throws
            ' OverflowException in CByte.
            Dim bytes(19) As Byte
            Dim j As Integer
            For j = 0 To 19
                bytes(j) = 0
            Next
            Dim k As Integer
            For k = 0 To data.m_Name.ToCharArray.Length - 1
                bytes(k) = CByte(Asc(data.m_Name.Chars(k)))
            Next
            FilePut(xFileID, bytes)
        Next
        FileClose(xFileID)
    End Sub
    Public Sub SaveAs(ByVal fullpath As String)
        Dim i As Integer
        Dim xFileID As Integer = FreeFile()
        FileOpen(xFileID, fullpath, OpenMode.Binary)
        Dim block, index As Integer
        For i = 0 To &H3FFF
            block = i \ 32
            index = i Mod 32
            ' Same layout as Save. Only item records are written, so a new file gets nothing
            ' before offset 428032 and no block headers from here.
            Dim position As Integer = 428032 + (block * 1188) + 4 + (index * 37) + 1
            Seek(xFileID, position)
            Dim data As ItemData = xTileData.ItemTable(i)

            FilePut(xFileID, data.m_Flags)
            FilePut(xFileID, data.m_Weight)
            FilePut(xFileID, data.m_Quality)
            FilePut(xFileID, data.m_unknown1)
            FilePut(xFileID, data.m_unknown2)
            FilePut(xFileID, data.m_Quantity)
            FilePut(xFileID, data.m_anim)
            FilePut(xFileID, data.m_unknown3)
            FilePut(xFileID, data.m_hue)
            FilePut(xFileID, data.m_unknown4)
            FilePut(xFileID, data.m_unknown5)
            FilePut(xFileID, data.m_Height)
            Dim bytes(19) As Byte
            Dim j As Integer
            For j = 0 To 19
                bytes(j) = 0
            Next
            Dim k As Integer
            For k = 0 To data.m_Name.ToCharArray.Length - 1
                bytes(k) = CByte(Asc(data.m_Name.Chars(k)))
            Next
            FilePut(xFileID, bytes)
        Next
        FileClose(xFileID)
    End Sub

End Class
