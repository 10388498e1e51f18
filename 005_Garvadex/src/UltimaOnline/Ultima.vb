' Reads, edits and writes Ultima Online client data files: records of seven bytes that start with
' a tile ID, the tile data table, and the verdata patch file with its entry table. CStaticReplacer
' streams one file into another and rewrites the leading Int16 of each record through its
' replacement list. CTileDataInfo wraps an Ultima.TileData loaded from the client folder and
' writes its land and item tables back out in groups of 32. CVerdata loads verdata.mul the first
' time VerdataData is read and lets entries be added or removed. It can rewrite the entry table,
' write a compacted copy, or append each block to the matching client .mul file and its index;
' each CVerdataEntry reads and caches its own bytes from the file it was loaded from. Verdata
' reads the same table once into shared state and keeps its stream open.
Imports System.IO

Namespace UltimaOnline

    Public Class CStaticReplacer

        ''' <summary>
        ''' One mapping from a tile ID to the ID that replaces it in ReplaceAllTileID.
        ''' </summary>
        Public Class CRemplacementID

            Public oldID As Short
            Public newID As Short

        End Class
        Public RemplacementIDs As New List(Of CRemplacementID)

        ''' <summary>
        ''' Rejects a second mapping for the same oldId, so the list holds at most one match per old
        ''' ID and the Find in ReplaceAllTileID never has to choose between matches. The new ID is
        ''' not checked, so several old IDs may map to one new ID.
        ''' </summary>
        Public Sub AddRemplacementID(ByVal oldId As Short, ByVal newId As Short)

            For Each RemplacementID As CRemplacementID In Me.RemplacementIDs
                If RemplacementID.oldID = oldId Then Throw New Exception("Replacement ID already exist.")
            Next

            Dim NewRemplacementID As CRemplacementID = New CRemplacementID()
            NewRemplacementID.oldID = oldId
            NewRemplacementID.newID = newId
            Me.RemplacementIDs.Add(NewRemplacementID)

        End Sub

        ''' <summary>
        ''' Copies the source to the new file one seven-byte record at a time: an Int16 ID, three
        ''' bytes and an Int16, all written back in the same order. The source length is expected to
        ''' be a multiple of 7, because a trailing partial record makes a read throw
        ''' EndOfStreamException. An existing target file is truncated by FileMode.Create.
        ''' </summary>
        Public Sub ReplaceAllTileID(ByVal SourceMulFile As System.IO.FileInfo, ByVal NewMulFile As System.IO.FileInfo)

            Dim fsInput As System.IO.FileStream = New System.IO.FileStream(SourceMulFile.FullName, IO.FileMode.Open, IO.FileAccess.Read)
            Dim fsOutput As System.IO.FileStream = New System.IO.FileStream(NewMulFile.FullName, IO.FileMode.Create, IO.FileAccess.Write)

            Dim Reader As BinaryReader = New BinaryReader(fsInput)
            Dim Writer As BinaryWriter = New BinaryWriter(fsOutput)

            While fsInput.Position < fsInput.Length

                Dim OldID As Short = Reader.ReadInt16
                Dim UnknownByte1 As Byte = Reader.ReadByte
                Dim UnknownByte2 As Byte = Reader.ReadByte
                Dim UnknownByte3 As Byte = Reader.ReadByte
                Dim UnknownShort As Short = Reader.ReadInt16

                ' Each record is looked up once, so mappings are not chained. With 1→2 and 2→3, a
                ' record holding 1 is written as 2, not 3.
                Dim Remplacement As CRemplacementID = RemplacementIDs.Find(Function(I As CRemplacementID) I.oldID = OldID)

                ' IDs with no mapping pass through unchanged. With only 100→200 listed, a record
                ' with ID 100 is written as 200 and one with ID 300 stays 300.
                If Not Remplacement Is Nothing Then
                    OldID = Remplacement.newID
                End If

                Writer.Write(OldID)
                Writer.Write(UnknownByte1)
                Writer.Write(UnknownByte2)
                Writer.Write(UnknownByte3)
                Writer.Write(UnknownShort)

            End While

            fsOutput.Close()
            fsInput.Close()

        End Sub

    End Class

    Public Class CTileDataInfo

        Private xTileData As Ultima.TileData

        ''' <summary>
        ''' Loads TileData.Mul from the client's folder. RawData hands out this same instance, so
        ''' edits made through it are what SaveAs writes.
        ''' </summary>
        Public Sub New(ByVal UltimaOnlineClient As CUltimaOnlineClient)

            xTileData = New Ultima.TileData(UltimaOnlineClient.Path.FullName & "\TileData.Mul")

        End Sub

        Public ReadOnly Property RawData() As Ultima.TileData
            Get
                Return xTileData
            End Get
        End Property

        Public Function GetTileData(ByVal ItemID As Integer) As Ultima.ItemData
            Return xTileData.ItemTable(ItemID)
        End Function

        ''' <summary>
        ''' Copies every field of the given value, name included, into the table entry at ItemID,
        ''' field by field.
        ''' </summary>
        Public Sub SetTileData(ByVal ItemID As Integer, ByVal TileData As Ultima.ItemData)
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

        ''' <summary>
        ''' Writes all land entries, then all item entries, each as 512 groups of 32 with a zero
        ''' Int32 before every group, so the 16384 land entries and the 16384 item entries are taken
        ''' from the tables in index order.
        ''' </summary>
        Public Sub SaveAs(ByVal File As System.IO.FileInfo)

            Dim fs As System.IO.FileStream = New System.IO.FileStream(File.FullName, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.Write)
            Dim tw As BinaryWriter = New BinaryWriter(fs)
            Dim i As Integer
            Dim j As Integer
            Dim k As Integer
            Dim h As Integer

            j = 0
            k = 0
            h = 0

            For i = 0 To &H1FF

                ' j is never changed, so each group starts with four zero bytes.
                tw.Write(j)

                For h = 0 To &H1F

                    Dim lid As Ultima.LandData = xTileData.LandTable(k)

                    ' A land record takes 26 bytes: Flags as an Int32, TextureID as an Int16, then
                    ' a 20-byte name. A group therefore takes 4 + 32 × 26 = 836 bytes.
                    Dim m As Integer = lid.Flags
                    tw.Write(m)
                    tw.Write(lid.TextureID)
                    ' The array is zeroed so that the name is padded with zero bytes up to 20. The
                    ' name is expected to fit in those 20 bytes, and each character's Asc code
                    ' must convert with CByte.
                    Dim ByteTab(19) As Byte

                    m = 0
                    While m < 20
                        ByteTab(m) = 0
                        m += 1
                    End While

                    For m = 0 To (lid.Name.ToCharArray.Length - 1)
                        ByteTab(m) = CByte(Asc(lid.Name(m)))
                    Next

                    tw.Write(ByteTab)

                    k += 1

                Next

            Next i

            ' k restarts at 0 because the item table is indexed on its own, apart from the land
            ' table.
            k = 0
            j = 0

            For i = 0 To &H1FF

                tw.Write(j)

                For h = 0 To &H1F

                    Dim lid As Ultima.ItemData = xTileData.ItemTable(k)

                    ' An item record takes 17 bytes of fields in this order, then a 20-byte name,
                    ' 37 bytes in all, so a group takes 4 + 32 × 37 = 1188 bytes.
                    tw.Write(lid.m_Flags)
                    tw.Write(lid.m_Weight)
                    tw.Write(lid.m_Quality)
                    tw.Write(lid.m_unknown1)
                    tw.Write(lid.m_unknown2)
                    tw.Write(lid.m_Quantity)
                    tw.Write(lid.m_anim)
                    tw.Write(lid.m_unknown3)
                    tw.Write(lid.m_hue)
                    tw.Write(lid.m_unknown4)
                    tw.Write(lid.m_unknown5)
                    tw.Write(lid.m_Height)

                    Dim ByteTab(19) As Byte

                    Dim m As Integer = 0
                    While m < 20
                        ByteTab(m) = 0
                        m += 1
                    End While

                    For m = 0 To (lid.m_Name.ToCharArray.Length - 1)
                        ByteTab(m) = CByte(Asc(lid.m_Name(m)))
                    Next

                    tw.Write(ByteTab)

                    k += 1

                Next

            Next i

            fs.Close()

        End Sub

    End Class

    ''' <summary>
    ''' Holds the fields of one item record. The constructor takes the name first and then the rest
    ''' in the order declared.
    ''' </summary>
    Public Structure ItemData
        Public m_Flags As Integer
        Public m_Weight As Byte
        Public m_Quality As Byte
        Public m_unknown1 As Short
        Public m_unknown2 As Byte
        Public m_Quantity As Byte
        Public m_anim As Short
        Public m_unknown3 As Byte
        Public m_hue As Byte
        Public m_unknown4 As Byte
        Public m_unknown5 As Byte
        Public m_Height As Byte
        Public m_Name As String

        Public Sub New(ByVal name As String, ByVal flags As Integer, ByVal weight As Byte, ByVal quality As Byte, ByVal unknown1 As Short, ByVal unknown2 As Byte, ByVal quantity As Byte, ByVal anim As Short, ByVal unknown3 As Byte, ByVal hue As Byte, ByVal unknown4 As Byte, ByVal unknown5 As Byte, ByVal height As Byte)

            Me.m_Name = name
            Me.m_Flags = flags
            Me.m_Weight = weight
            Me.m_Quality = quality
            Me.m_unknown1 = unknown1
            Me.m_unknown2 = unknown2
            Me.m_Quantity = quantity
            Me.m_anim = anim
            Me.m_unknown3 = unknown3
            Me.m_hue = hue
            Me.m_unknown4 = unknown4
            Me.m_unknown5 = unknown5
            Me.m_Height = height

        End Sub

    End Structure

    ''' <summary>
    ''' Holds one land record's name, flags and texture ID. The values are set only through the
    ''' constructor and can be read but not changed afterwards.
    ''' </summary>
    Public Structure LandData
        Private m_Name As String
        Private m_Flags As TileFlag
        Private m_TextureID As Short

        Public Sub New(ByVal name As String, ByVal flags As TileFlag, ByVal textureid As Short)
            m_Name = name
            m_Flags = flags
            m_TextureID = textureid
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return m_Name
            End Get
        End Property

        Public ReadOnly Property Flags() As TileFlag
            Get
                Return m_Flags
            End Get
        End Property

        Public ReadOnly Property TextureID() As Short
            Get
                Return m_TextureID
            End Get
        End Property
    End Structure

    ''' <summary>
    ''' Holds the verdata entry table as an array, which stays Nothing until the first read of
    ''' VerdataData loads it from File.
    ''' </summary>
    Public Class CVerdata

        Private xVerdataData() As CVerdataEntry
        Public ReadOnly Property VerdataData() As CVerdataEntry()
            Get
                If xVerdataData Is Nothing Then LoadVerdata()
                Return xVerdataData
            End Get
        End Property

        Public Sub AddEntry(ByVal VerdataEntry As CVerdataEntry)

            ' Reading VerdataData first forces the lazy load, so the new entry lands after the
            ' entries from the file. It must come before the ReDim, which takes the old array
            ' before it evaluates the new bound.
            Dim Count As Integer = VerdataData.Length
            ReDim Preserve xVerdataData(Count)
            xVerdataData(UBound(xVerdataData)) = VerdataEntry

        End Sub

        ''' <summary>
        ''' Rebuilds the array without every element that is the same object as VerdataEntry, so an
        ''' entry listed twice is dropped both times. If nothing was dropped, the lengths stay equal
        ''' and the method throws, leaving the array as it was.
        ''' </summary>
        Public Sub RemoveEntry(ByVal VerdataEntry As CVerdataEntry)

            Dim NewList() As CVerdataEntry = New CVerdataEntry() {}

            For Each Entry As CVerdataEntry In VerdataData
                If Not (Entry Is VerdataEntry) Then
                    ReDim Preserve NewList(NewList.Length)
                    NewList(UBound(NewList)) = Entry
                End If
            Next

            If NewList.Length = xVerdataData.Length Then Throw New Exception("Entry not found")
            xVerdataData = NewList

        End Sub

        ''' <summary>
        ''' Implicit members count on from 3: Art is 4, AnimMul 6, TexMap 10, GumpArt 12, Multi 14
        ''' and Skills 16. AnimData follows TileData as 31.
        ''' </summary>
        Public Enum TFileID

            Map0 = 0
            Statidx = 1
            Statics = 2
            ArtIdx = 3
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
        ''' Mirrors the five Int32 fields of one 20-byte entry record.
        ''' </summary>
        Public Structure TVerdataInfo

            Public FileID As TFileID
            Public Index As Integer
            Public Lookup As Integer
            Public Length As Integer
            Public Extra As Integer

        End Structure

        ''' <summary>
        ''' Returns Index − 16384 for each Art entry, in table order. Index 16500 gives 116, and an
        ''' index below 16384 gives a negative value.
        ''' </summary>
        Public Function GetHandledArt() As List(Of Integer)

            Dim List As List(Of Integer) = New List(Of Integer)

            For Each VerdataEntry As CVerdataEntry In VerdataData
                If VerdataEntry.FileID = TFileID.Art Then List.Add(VerdataEntry.Index - 16384)
            Next

            Return List

        End Function

        ''' <summary>
        ''' Overwrites the count and the 20-byte entry records at the start of verdata.mul in the
        ''' client folder, a path looked up again here rather than taken from File. FilePut of an
        ''' Integer writes 4 bytes. Entries with Lookup −1 are written too, and Lookup offsets go
        ''' out unchanged, so block bytes after the table are not moved or rewritten. Nothing
        ''' happens if the file does not exist.
        ''' </summary>
        Public Sub Save()

            Dim UltimaOnlineClient As CUltimaOnlineClient = New CUltimaOnlineClient()

            If Not IO.File.Exists(UltimaOnlineClient.Path.FullName & "\verdata.mul") Then
                Exit Sub
            End If

            Dim FileIndex As Integer = FreeFile()
            FileOpen(FileIndex, UltimaOnlineClient.Path.FullName & "\verdata.mul", OpenMode.Binary, OpenAccess.Default, OpenShare.Default)
            FilePut(FileIndex, VerdataData.Length)

            For Each VerdataEntry As CVerdataEntry In VerdataData
                FilePut(FileIndex, CType(VerdataEntry.FileID, Integer))
                FilePut(FileIndex, VerdataEntry.Index)
                FilePut(FileIndex, VerdataEntry.Lookup)
                FilePut(FileIndex, VerdataEntry.Length)
                FilePut(FileIndex, VerdataEntry.Extra)
            Next

            FileClose(FileIndex)

        End Sub

        Public Sub SaveAs(ByVal NewFile As System.IO.FileInfo)

            ' Every block is read into its cache before the target is opened, so the target may be
            ' the file the entries were loaded from.
            For Each Block As CVerdataEntry In VerdataData
                If Block.Lookup <> -1 Then Dim Data() As Byte = Block.GetData
            Next
            Dim fs As System.IO.FileStream = New System.IO.FileStream(NewFile.FullName, IO.FileMode.Create, IO.FileAccess.Write, IO.FileShare.Write)
            Dim ms As BinaryWriter = New BinaryWriter(fs)

            ' Only entries with a Lookup other than −1 go into the copy. Those with −1 are left
            ' out of both the table and the data.
            Dim VerdataCount As Integer = 0

            For Each Block As CVerdataEntry In VerdataData
                If Block.Lookup <> -1 Then
                    VerdataCount += 1
                End If
            Next

            ms.Write(VerdataCount)
            Dim VerdataBlockLength As Integer = 20
            ' Block data starts right after the count and the table. With 3 kept blocks of lengths
            ' 10, 0 and 50, offsets are 4 + 60 = 64, 74 and 74, and the file ends at 124.
            Dim VerdataDataStream As Long = (VerdataCount * VerdataBlockLength) + 4
            Dim Offset As Integer = CInt(VerdataDataStream)


            For Each Block As CVerdataEntry In VerdataData

                If Block.Lookup <> -1 Then

                    Dim Data() As Byte = Block.GetData

                    ' The in-memory entry is changed to describe the new file, while its File
                    ' still names the old one. The data cached by the first loop keeps GetData
                    ' from reading the old file at the new offset.
                    Block.Lookup = Offset
                    ' Length becomes the number of bytes actually read. That count has the top bit
                    ' cleared by GetData, and it is smaller if the source ended early.
                    Block.Length = Data.Length

                    ms.Write(CInt(Block.FileID))
                    ms.Write(Block.Index)
                    ms.Write(Block.Lookup)
                    ms.Write(Block.Length)
                    ms.Write(Block.Extra)

                    Offset += Block.Length

                End If

            Next

            For Each Block As CVerdataEntry In VerdataData

                ' Lookup now holds an offset of at least 4 for every block kept, so this test
                ' selects the same blocks, in the same order, as the table loop.
                If Not Block.Lookup = -1 Then
                    ms.Write(Block.GetData)
                End If

            Next

            fs.Close()

        End Sub

        ''' <summary>
        ''' Reads a count and that many 20-byte records. A missing file, or no File set, gives an
        ''' empty table rather than an error. A count of 0 makes ReDim give an empty array. Block
        ''' bytes are not read here: each entry is given xFile so that GetData can read them later.
        ''' </summary>
        Private Sub LoadVerdata()

            If xFile Is Nothing OrElse System.IO.File.Exists(xFile.FullName) = False Then
                xVerdataData = New CVerdataEntry() {}
                Exit Sub
            End If

            Dim fs As FileStream = New FileStream(xFile.FullName, FileMode.Open, FileAccess.Read, FileShare.Read)
            Dim br As BinaryReader = New BinaryReader(fs)
            Dim total As Integer = br.ReadInt32()

            Dim Entry As CVerdataEntry
            ReDim xVerdataData(total - 1)

            For i As Integer = 0 To total - 1
                Entry = New CVerdataEntry(xFile)
                Entry.FileID = CType(br.ReadInt32(), TFileID)
                Entry.Index = br.ReadInt32()
                Entry.Lookup = br.ReadInt32()
                Entry.Length = br.ReadInt32()
                Entry.Extra = br.ReadInt32()
                xVerdataData(i) = Entry
            Next

            fs.Close()

        End Sub

        Public Event BlockPatched As BlockPatchedEventHandler
        Public Delegate Sub BlockPatchedEventHandler(ByVal sender As Object, ByVal e As PatchedEventArgs)

        ''' <summary>
        ''' For each entry whose FileID has a mapping below, appends the block to the end of that
        ''' .mul file in UOPath and points its index record at it. Entries of any other FileID are
        ''' skipped. Running it twice appends the blocks again, and the index then points at the
        ''' newer copy.
        ''' </summary>
        Public Sub PatchVerdata(ByVal UOPath As String)

            Dim fs As FileStream = New FileStream(File.FullName, FileMode.Open, FileAccess.Read, FileShare.Read)
            Dim Entries() As CVerdataEntry = VerdataData

            For Each Entry As CVerdataEntry In Entries

                Dim FileName As String = ""
                Dim IdxName As String = ""

                Select Case Entry.FileID

                    Case CVerdata.TFileID.Art
                        FileName = "art.mul"
                        IdxName = "artidx.mul"
                    Case CVerdata.TFileID.AnimMul
                        FileName = "anim.mul"
                        IdxName = "anim.idx"
                    Case CVerdata.TFileID.GumpArt
                        FileName = "gumpart.mul"
                        IdxName = "gumpidx.mul"
                    Case CVerdata.TFileID.Statics
                        FileName = "statics0.mul"
                        IdxName = "staidx0.mul"
                    Case CVerdata.TFileID.Skills
                        FileName = "skills.mul"
                        IdxName = "skills.idx"
                    Case CVerdata.TFileID.TexMap
                        FileName = "texmaps.mul"
                        IdxName = "texidx.mul"
                    Case CVerdata.TFileID.Multi
                        FileName = "multi.mul"
                        IdxName = "multi.idx"

                End Select

                If FileName <> "" Then

                    Dim fsUO As FileStream = New FileStream(UOPath & "\" & FileName, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
                    Dim fsUOIDX As FileStream = New FileStream(UOPath & "\" & IdxName, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)

                    Dim TWIDX As BinaryWriter = New BinaryWriter(fsUOIDX)
                    Dim TW As BinaryWriter = New BinaryWriter(fsUO)

                    ' Index records are 12 bytes: offset, length and extra as Int32s. Entry.Index
                    ' 5 writes bytes 60 to 71 of the index file.
                    fsUOIDX.Seek(Entry.Index * 12, SeekOrigin.Begin)
                    fsUO.Seek(0, SeekOrigin.End)
                    ' The block comes from the entry's own file, where its Lookup points.
                    Dim Data() As Byte = Entry.GetData

                    ' The position taken before the write is the old end of the file. If the .mul
                    ' file is 1000 bytes long, the index gets offset 1000 and the data occupies
                    ' bytes 1000 onward.
                    TWIDX.Write(CInt(fsUO.Position))
                    TWIDX.Write(Entry.Length)
                    TWIDX.Write(Entry.Extra)

                    TW.Write(Data)

                    fsUO.Close()
                    fsUOIDX.Close()

                    ' Raised once per appended block, after both files are closed.
                    RaiseEvent BlockPatched(Me, New PatchedEventArgs(Entry))

                End If

            Next

            fs.Close()

        End Sub

        ''' <summary>
        ''' Carries the entry that has just been written into the client files.
        ''' </summary>
        Public Class PatchedEventArgs

            Inherits EventArgs

            Private xVerdataBlock As CVerdataEntry

            Public ReadOnly Property Block() As CVerdataEntry
                Get
                    Return xVerdataBlock
                End Get
            End Property

            Public Sub New(ByVal VerdataBlock As CVerdataEntry)

                xVerdataBlock = VerdataBlock

            End Sub

        End Class

        ''' <summary>
        ''' Leaving the array Nothing defers reading until VerdataData is first used. The file does
        ''' not need to exist at this point.
        ''' </summary>
        Public Sub New(ByVal UltimaOnlineClient As CUltimaOnlineClient)

            xVerdataData = Nothing
            xFile = New System.IO.FileInfo(UltimaOnlineClient.Path.FullName & "\verdata.mul")

        End Sub

        Private xFile As System.IO.FileInfo
        Public ReadOnly Property File() As System.IO.FileInfo
            Get
                Return xFile
            End Get
        End Property

    End Class

    ''' <summary>
    ''' One verdata table record plus the file it came from. Its data is read from that file on
    ''' demand.
    ''' </summary>
    Public Class CVerdataEntry

        Private xFileID As CVerdata.TFileID
        Private xIndex As Integer
        Private xLookup As Integer
        Private xLength As Integer
        Private xExtra As Integer

        Private xCachedData() As Byte = Nothing

        Private xFile As System.IO.FileInfo

        Public Property FileID() As CVerdata.TFileID
            Get
                Return xFileID
            End Get
            Set(ByVal Value As CVerdata.TFileID)
                xFileID = Value
            End Set
        End Property

        Public Property Index() As Integer
            Get
                Return xIndex
            End Get
            Set(ByVal Value As Integer)
                xIndex = Value
            End Set
        End Property

        Public Property Lookup() As Integer
            Get
                Return xLookup
            End Get
            Set(ByVal Value As Integer)
                xLookup = Value
            End Set
        End Property

        Public Property Length() As Integer
            Get
                Return xLength
            End Get
            Set(ByVal Value As Integer)
                xLength = Value
            End Set
        End Property

        Public Property Extra() As Integer
            Get
                Return xExtra
            End Get
            Set(ByVal Value As Integer)
                xExtra = Value
            End Set
        End Property

        ''' <summary>
        ''' Reads Length bytes at Lookup from the entry's own file on the first call only, then
        ''' returns the cached array. Later changes to Lookup or Length do not cause another read,
        ''' and SaveAs relies on that.
        ''' </summary>
        Public ReadOnly Property GetData() As Byte()

            Get

                If xCachedData Is Nothing Then

                    ' With a length of zero, this empty array is cached and the file is never
                    ' opened.
                    xCachedData = New Byte(-1) {}
                    ' The top bit is cleared before use, so a Length of &H80000030 reads 48 bytes.
                    ' And-ing with −1 leaves the value unchanged, so the test is just whether it
                    ' is nonzero.
                    Dim DataLength As Integer = Me.Length And Integer.MaxValue

                    If (DataLength And -1) <> 0 Then

                        Dim fs As FileStream = New FileStream(xFile.FullName, FileMode.Open, FileAccess.Read, FileShare.Read)
                        Dim br As BinaryReader = New BinaryReader(fs)
                        fs.Seek(Lookup, SeekOrigin.Begin)
                        Dim buffer() As Byte = br.ReadBytes(DataLength)
                        fs.Close()
                        fs.Dispose()
                        xCachedData = buffer

                    End If

                End If

                Return xCachedData

            End Get

        End Property

        Public ReadOnly Property File() As System.IO.FileInfo
            Get
                Return xFile
            End Get
        End Property

        ''' <summary>
        ''' The file given here is where GetData reads from, even after SaveAs has moved Lookup to
        ''' an offset in another file.
        ''' </summary>
        Public Sub New(ByVal VerdataFile As System.IO.FileInfo)
            xFile = VerdataFile
        End Sub

    End Class

    ''' <summary>
    ''' Shared copy of the verdata entry table, read once. The stream stays open after loading and
    ''' is exposed through Stream.
    ''' </summary>
    Public Class Verdata

        Private Shared m_Patches() As Entry5D
        Private Shared m_Stream As System.IO.Stream

        Public Shared ReadOnly Property Stream() As System.IO.Stream
            Get
                Return m_Stream
            End Get
        End Property

        Public Shared ReadOnly Property Patches() As Entry5D()
            Get
                Return m_Patches
            End Get
        End Property

        ''' <summary>
        ''' Runs once, before the first use of any shared member. If verdata.mul is missing, the
        ''' FileStream constructor throws, and that surfaces as a TypeInitializationException.
        ''' </summary>
        Shared Sub New()

            Dim UltimaOnlineClient As CUltimaOnlineClient = New CUltimaOnlineClient()
            Dim path As String = UltimaOnlineClient.Path.FullName & "\verdata.mul"

            If path Is Nothing Then

                m_Patches = New Entry5D(0) {}
                m_Stream = System.IO.Stream.Null

            Else

                m_Stream = New FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read)
                Dim bin As BinaryReader = New BinaryReader(m_Stream)
                ' The array bound is the count read from the file, and the loop below fills each
                ' element from the stream.
                m_Patches = New Entry5D((bin.ReadInt32() + 1) - 1) {}

                Dim i As Integer = 0
                While i < m_Patches.Length
                    ' Fields are read in the same 20-byte order as CVerdata.LoadVerdata: file,
                    ' index, lookup, length and extra.
                    m_Patches(i).file = bin.ReadInt32()
                    m_Patches(i).index = bin.ReadInt32()
                    m_Patches(i).lookup = bin.ReadInt32()
                    m_Patches(i).length = bin.ReadInt32()
                    m_Patches(i).extra = bin.ReadInt32()
                    System.Threading.Interlocked.Increment(i)
                End While

            End If

        End Sub

    End Class

End Namespace
