''' <summary>
''' Loads two Ultima.TileData instances, one from the client folder and one from
''' Import\default_uo_tiledata, but every accessor reads or writes the shared
''' Ultima.TileData.ItemTable instead of either instance. Save writes items 0 to 16383 of that table
''' back into the client tiledata.mul, seeking to each record, so bytes outside those records are
''' left untouched.
''' </summary>
Public Class CTileDataInfo

    Dim xTileData As Ultima.TileData
    Dim xOrgTileData As Ultima.TileData

    Public Sub New()

        xTileData = New Ultima.TileData(CServer.PathUO & "\Tiledata.mul")
        xOrgTileData = New Ultima.TileData(Environment.CurrentDirectory & "\Import\default_uo_tiledata\tiledata.mul")

        sConsole.Log(Ultima.TileData.ItemTable.Length & " items loaded.")

    End Sub

    ''' <summary>
    ''' Returns the same shared ItemTable entry as GetTileData; ItemID must be a valid index into
    ''' that table.
    ''' </summary>
    Default Public ReadOnly Property GetOrgTileData(ByVal ItemID As Integer) As Ultima.ItemData
        Get
            Return Ultima.TileData.ItemTable(ItemID)
        End Get
    End Property

    Public Function GetTileData(ByVal ItemID As Integer) As Ultima.ItemData
        Return Ultima.TileData.ItemTable(ItemID)
    End Function

    Public Sub SetTileData(ByVal ItemID As Integer, ByVal TileData As Ultima.ItemData)
        Ultima.TileData.ItemTable(ItemID) = TileData
    End Sub

    Public Sub Save()

        Dim FileHandle As Integer

        FileHandle = FreeFile()
        FileOpen(FileHandle, CServer.PathUO & "\tiledata.mul", OpenMode.Binary)

        Dim Block As Integer
        Dim Itemdata As Integer

        'Boucle pour chaque item
        For CI As Integer = 0 To 16383 '&H3FFF

            ' Items come in blocks of 32, each block a 4-byte header plus 32 records of 37 bytes
            ' (1188), starting at byte 428032; the +1 turns the 0-based offset into a 1-based Seek
            ' position. For example, CI 33 is block 1, slot 1: 428032+1188+4+37+1 = 429262.
            Block = CI \ 32
            Itemdata = CI Mod 32
            'Offset dans le fichier
            Dim Offset As Integer = (428032 + (Block) * 1188) + 4 + Itemdata * 37 + 1

            Seek(FileHandle, Offset)

            Dim OrData As Ultima.ItemData = Ultima.TileData.ItemTable(CI)

            'sauvegarde la data
            FilePut(FileHandle, CType(OrData.m_Flags, Integer))
            FilePut(FileHandle, OrData.m_Weight)
            FilePut(FileHandle, OrData.m_Quality)
            FilePut(FileHandle, OrData.m_unknown1)
            FilePut(FileHandle, OrData.m_unknown2)
            FilePut(FileHandle, OrData.m_Quantity)
            FilePut(FileHandle, OrData.m_anim)
            FilePut(FileHandle, OrData.m_unknown3)
            FilePut(FileHandle, OrData.m_hue)
            FilePut(FileHandle, OrData.m_unknown4)
            FilePut(FileHandle, OrData.m_unknown5)
            FilePut(FileHandle, OrData.m_Height)

            ' The name always takes 20 zero-padded bytes; a name longer than 20 characters would
            ' index past tmpName.
            Dim tmpName(19) As Byte
            Dim szIndex As Integer
            For szIndex = 0 To 19
                tmpName(szIndex) = 0
            Next

            For szIndex = 0 To OrData.m_Name.ToCharArray.Length - 1
                tmpName(szIndex) = Asc(OrData.m_Name(szIndex))
            Next
            FilePut(FileHandle, tmpName)

        Next CI

        FileClose(FileHandle)

    End Sub

End Class
