Imports Garvadex.Scripts
Imports Garvadex.UltimaOnline

''' <summary>
''' The console's jobs on the game client's files (generatescp, i, patchverdata, rebuildmulfile,
''' expandmap, merge), item and character images, on client folders the tests write.
''' </summary>
Public Class ClientFilesTests
    ''' <summary>
    ''' xUnit builds a new instance for every test, so each test gets its own temporary folder from
    ''' Repo.NewFolder and a client folder inside it.
    ''' </summary>
    Private ReadOnly Work As String = Repo.NewFolder()
    Private ReadOnly Client As String = Path.Combine(Work, "client")

    ''' <summary>
    ''' Logs and Export\Export Items Ore are created and the process's current directory is set to
    ''' Work before the server is built, so relative paths the server uses resolve inside this
    ''' test's folder.
    ''' </summary>
    Private Function StartServer(ByVal shard As String) As CServer
        Directory.CreateDirectory(Path.Combine(Work, "logs"))
        Directory.CreateDirectory(Path.Combine(Work, "Export", "Export Items Ore"))
        Environment.CurrentDirectory = Work
        Dim server As New CServer(shard, "test")
        server.Init()
        Return server
    End Function

    ''' <summary>Items 0 to &amp;H2FFF have art, so &amp;H3000 is the first free item ID.</summary>
    Private Shared Sub UsedArt(ByVal dir As String, ByVal ParamArray more() As (Index As Integer, Data As Byte(), Extra As Integer))
        ' Art indices &H4000 to &H6FFF hold the art of items 0 to &H2FFF (item ID plus &H4000, as
        ' &H53B9 pairs with item &H13B9 in these tests), each given an empty block; entries in
        ' more follow them in the &H8000-entry index.
        Indexed(dir, "artidx.mul", "art.mul", &H8000, Enumerable.Range(&H4000, &H3000).Select(Function(i) (i, New Byte() {}, 0)).Concat(more).ToArray)
    End Sub

    Private Shared Function ReadVerdata(ByVal file As String) As (Index As Integer, Data As Byte())()
        Dim v() As Byte = IO.File.ReadAllBytes(file)
        ' The file starts with an Int32 entry count, and entry i is a 20-byte record at 4 + i*20
        ' whose second, third and fourth Int32s are block index, data offset and length; entry 1
        ' reads its index at 28, offset at 32 and length at 36, and the first and fifth fields are
        ' not read.
        Return Enumerable.Range(0, BitConverter.ToInt32(v, 0)).Select(Function(i) (BitConverter.ToInt32(v, 8 + i * 20), v.Skip(BitConverter.ToInt32(v, 12 + i * 20)).Take(BitConverter.ToInt32(v, 16 + i * 20)).ToArray)).ToArray
    End Function

    <Fact>
    Public Sub GenerateScpListsUnscriptedVerdataArt()
        NewClient(Client)
        ' Items &H3001 and &H3002 get their art through verdata entries &H7001 and &H7002, and the
        ' tiledata flags choose the type written: 2 gives t_weapon_sword and &H20000000 gives
        ' t_door, with the exact casing the asserts pin.
        TileData(Client, (&H13B9, "epee zyx", 2), (&H3001, "hache zyx", 2), (&H3002, "porte zyx", &H20000000))
        ' &H10 is land art (below &H4000): valid in verdata, but no item.
        ClientFiles.Verdata(Client, (4, &H53B9, Art(1), 0), (4, &H7001, Art(2), 0), (4, &H7002, Art(3), 0), (4, &H10, Art(4), 0))
        Dim server As CServer = StartServer(Repo.Combine("stubs/shard"))
        Directory.CreateDirectory(Path.Combine(Work, "Export", "Items"))
        ' GenerateScp writes Export\Items\GenerateScp.scp, so that folder is made first; item
        ' &H13B9 is left out because the sample shard already scripts it as the ITEMDEF 013b9 that
        ' the next test moves.
        server.GenerateScp()
        Dim scp As String = File.ReadAllText(Path.Combine(Work, "Export", "Items", "GenerateScp.scp"))
        Assert.DoesNotContain("13B9", scp)
        Assert.Contains("[Itemdef 03001]" & vbCrLf & "Name=hache zyx" & vbCrLf & "Type=t_weapon_sword", scp)
        Assert.Contains("[Itemdef 03002]" & vbCrLf & "Name=porte zyx" & vbCrLf & "TYPE=t_door", scp)
    End Sub

    <Fact>
    Public Sub InitVerdataExportMovesCollidingArt()
        UsedArt(NewClient(Client))
        Dim import As String = Path.Combine(Work, "Import")
        Directory.CreateDirectory(Path.Combine(import, "Exceptions"))
        Directory.CreateDirectory(Path.Combine(import, "default_uo_files"))
        ' 013b9 has art in the client and moves to the first free ID; 03001 is free and kept.
        ClientFiles.Verdata(import, (4, &H53B9, Art(&H7C00), 0), (4, &H7001, Art(5), 0))
        TileData(import, (&H13B9, "epee zyx", 2), (&H3001, "hache zyx", 2))
        ' Radar colours follow the move: &H1234 at &H53B9 ends at &H7000, while &H53B9 itself
        ' takes &H777 from default_uo_files; tiledata likewise puts epee zyx at &H3000 and epee
        ' viking back at &H13B9.
        Radarcol(import, (&H53B9, &H1234S), (&H7001, &H555S))
        ' The statics record for &H13B9 is expected back as &H3000 with its other fields
        ' unchanged, and the &H3001 record as it is.
        File.WriteAllBytes(Path.Combine(import, "statics0.mul"), Rec(&H13B9, 1, 2, 3).Concat(Rec(&H3001, 4, 5, 6)).ToArray)
        File.WriteAllText(Path.Combine(import, "Exceptions", "artworks.txt"), "03001" & vbLf)
        File.WriteAllText(Path.Combine(import, "CopieAtEndOf_body.def"), "400 {402} 0" & vbLf)
        TileData(Path.Combine(import, "default_uo_files"), (&H13B9, "epee viking", 2))
        Radarcol(Path.Combine(import, "default_uo_files"), (&H53B9, &H777S))
        Dim shard As String = Path.Combine(Work, "shard")
        My.Computer.FileSystem.CopyDirectory(Repo.Combine("stubs/shard"), shard)
        ' Only whole IDs move, and *_defs scripts are passed over.
        Dim sample As String = Path.Combine(shard, "scripts", "sample_items.scp")
        File.WriteAllText(sample, File.ReadAllText(sample).Replace("[EOF]", "[DEFNAME ids]" & vbLf & "d_longer 013b90" & vbLf & vbLf & "[ITEMDEF i_dupes]" & vbLf & "ID=01766" & vbLf & "DUPELIST=013b9,013b90" & vbLf & vbLf & "[EOF]"))
        File.WriteAllText(Path.Combine(shard, "scripts", "more_defs.scp"), "[DEFNAME more]" & vbLf & "d_sword 013b9" & vbLf & "[EOF]" & vbLf)
        Dim server As CServer = StartServer(shard)
        ' Import is never passed in: it sits under Work, the current directory, and the outputs
        ' appear under Export and the shard's scripts_new.
        server.InitVerdataExport()
        ' Worked case: DUPELIST=013b9,013b90 becomes 03000,013b90, because 013b9 moved to the
        ' first free ID &H3000 and 013b90 is a different, longer ID.
        Assert.Equal("03000,013b90", CItemDef.GetItem("i_dupes", server.World).Dupelist)

        Dim export As String = Path.Combine(Work, "Export")
        Dim v = ReadVerdata(Path.Combine(export, "Verdata.mul"))
        ' The moved art keeps its bytes but is indexed &H7000 (item &H3000 plus &H4000) and comes
        ' before the kept &H7001 entry.
        Assert.Equal({&H7000, &H7001}, v.Select(Function(e) e.Index))
        Assert.Equal(Art(&H7C00), v(0).Data)
        Dim tiles As New Ultima.TileData(Path.Combine(export, "TileData.mul"))
        Assert.Equal({"epee zyx", "epee viking", "hache zyx"}, {tiles.ItemTable(&H3000).m_Name, tiles.ItemTable(&H13B9).m_Name, tiles.ItemTable(&H3001).m_Name})
        Dim radar() As Byte = File.ReadAllBytes(Path.Combine(export, "radarcol.mul"))
        ' radarcol.mul holds one Int16 per index, so index &H7000 sits at byte offset &HE000.
        Assert.Equal({&H1234S, &H777S}, {BitConverter.ToInt16(radar, &H7000 * 2), BitConverter.ToInt16(radar, &H53B9 * 2)})
        Assert.Equal(Rec(&H3000, 1, 2, 3).Concat(Rec(&H3001, 4, 5, 6)), File.ReadAllBytes(Path.Combine(export, "statics0.mul")))
        Assert.Equal("400 {402} 0", File.ReadAllText(Path.Combine(export, "CopieAtEndOf_body.def")).Trim)
        Dim items As String = File.ReadAllText(Path.Combine(shard, "scripts_new", "sample_items.scp"))
        Assert.Contains("[ITEMDEF 03000]" & vbLf & "DEFNAME=i_sword_viking", items)
        Assert.Contains("d_longer 013b90", items)
        Assert.False(File.Exists(Path.Combine(shard, "scripts_new", "more_defs.scp")))
        Assert.True(File.Exists(Path.Combine(export, "Garvadex_sys_crafting_blacksmithing.scp")))
    End Sub

    <Fact>
    Public Sub PatchVerdataAppendsBlocksAndRefusesTileData()
        NewClient(Client)
        ' Art &H4010 starts as the Art(1, 2) block that verdata replaces; &H4011 has no verdata
        ' entry and must come through unchanged.
        Indexed(Client, "artidx.mul", "art.mul", &H8000, (&H4010, Art(1, 2), 0), (&H4011, Art(3), 0))
        Indexed(Client, "gumpidx.mul", "gumpart.mul", 65535, (7, {1, 2, 3, 4}, &H10002))
        Indexed(Client, "anim.idx", "anim.mul", 10, (2, {9, 9}, 0))
        Indexed(Client, "staidx0.mul", "statics0.mul", 8, (3, Rec(1, 0, 0, 0), 0))
        TileData(Client, (5, "clou", 0))
        Dim tiles() As Byte = File.ReadAllBytes(Path.Combine(Client, "tiledata.mul"))
        Dim statics() As Byte = Rec(&H100, 1, 1, 1).Concat(Rec(&H101, 2, 2, 2)).ToArray
        ' A tiledata block (file 30) is one PatchVerdata does not apply.
        ClientFiles.Verdata(Client, (4, &H4010, Art(5, 6, 7), 0), (12, 7, {5, 5, 5, 5, 5, 5}, &H30002), (2, 3, statics, 0), (30, 5, {1, 2, 3}, 0))
        StartServer(Repo.Combine("stubs/shard")).PatchVerdata()

        Assert.Equal(Art(5, 6, 7), Entry(Client, "artidx.mul", "art.mul", &H4010))
        Assert.Equal(Art(3), Entry(Client, "artidx.mul", "art.mul", &H4011))
        ' The art file's length is just the two live blocks, so the replaced Art(1, 2) bytes are
        ' not kept.
        Assert.Equal(Art(5, 6, 7).Length + Art(3).Length, New FileInfo(Path.Combine(Client, "art.mul")).Length)
        Assert.Equal({5, 5, 5, 5, 5, 5}, Entry(Client, "gumpidx.mul", "gumpart.mul", 7).Select(Function(b) CInt(b)))
        ' Gump index records are 12 bytes (offset, length, extra), so block 7's extra is at 7*12+8
        ' = 92 and now holds the verdata's &H30002 instead of &H10002.
        Assert.Equal(&H30002, BitConverter.ToInt32(File.ReadAllBytes(Path.Combine(Client, "gumpidx.mul")), 7 * 12 + 8))
        Assert.Equal(statics, Entry(Client, "staidx0.mul", "statics0.mul", 3))
        ' tiledata.mul must match, byte for byte, the snapshot taken before patching.
        Assert.Equal(tiles, File.ReadAllBytes(Path.Combine(Client, "tiledata.mul")))
    End Sub

    <Fact>
    Public Sub RebuildMulFileCompactsAndKeepsEntries()
        NewClient(Client)
        ' Blocks are written out of index order, each after 4 unused bytes.
        Indexed(Client, "artidx.mul", "art.mul", &H8000, (&H4020, Art(1, 2, 3), 0), (&H4001, Art(4), 0), (5, {7, 7}, 0))
        Indexed(Client, "gumpidx.mul", "gumpart.mul", 65535, (300, {1, 2, 3}, &H10001), (2, {4}, &H20003))
        Indexed(Client, "anim.idx", "anim.mul", 120, (116, {8, 8, 8}, 0), (0, {}, 0))
        ' Entry bytes are captured before the rebuild so the assert after it shows blocks moved
        ' without changing.
        Dim before = {Entry(Client, "artidx.mul", "art.mul", &H4020), Entry(Client, "gumpidx.mul", "gumpart.mul", 2), Entry(Client, "anim.idx", "anim.mul", 116)}
        Dim gumpidx() As Byte = File.ReadAllBytes(Path.Combine(Client, "gumpidx.mul"))
        ' DefragUOFile runs on a client object that is not kept in a variable.
        Call New CUltimaOnlineClient(New DirectoryInfo(Client)).DefragUOFile()

        Assert.Equal(before, {Entry(Client, "artidx.mul", "art.mul", &H4020), Entry(Client, "gumpidx.mul", "gumpart.mul", 2), Entry(Client, "anim.idx", "anim.mul", 116)})
        Assert.Equal(Art(4), Entry(Client, "artidx.mul", "art.mul", &H4001))
        Assert.Null(Entry(Client, "artidx.mul", "art.mul", &H4002))
        ' Compacted sizes are the sums of the live blocks: art is Art(1, 2, 3) + Art(4) + 2 for
        ' block 5's {7, 7}, gumpart is 3 + 1 = 4, and anim is 3 since the empty block 0 adds
        ' nothing.
        Assert.Equal({Art(1, 2, 3).Length + Art(4).Length + 2, 4, 3}, {"art.mul", "gumpart.mul", "anim.mul"}.Select(Function(f) CInt(New FileInfo(Path.Combine(Client, f)).Length)))
        ' Gump 2's extra stays &H20003 at 2*12+8 = 32, and the index keeps its length.
        Assert.Equal(&H20003, BitConverter.ToInt32(File.ReadAllBytes(Path.Combine(Client, "gumpidx.mul")), 2 * 12 + 8))
        Assert.Equal(gumpidx.Length, New FileInfo(Path.Combine(Client, "gumpidx.mul")).Length)
    End Sub

    <Fact>
    Public Sub ExpandMapKeepsEachBlocksStatics()
        NewClient(Client)
        ' Block 1's statics come before block 0's in statics0.mul.
        Map(Client, 3, (1, Rec(&H100, 1, 1, 5).Concat(Rec(&H101, 2, 2, -3)).ToArray, 0), (0, Rec(&H200, 0, 0, 7), 0))
        ' A longer index left by an earlier run is rewritten to its new length.
        Dim export As String = Directory.CreateDirectory(Path.Combine(Client, "Export")).FullName
        ' New Byte(n) has n+1 elements, so this index is 100 bytes longer than 896 by 512 blocks
        ' of 12-byte records (5,505,024 bytes).
        File.WriteAllBytes(Path.Combine(export, "staidx0.mul"), New Byte(896 * 512 * 12 + 99) {})
        ' ExpandMap writes into Client\Export: map0.mul is copied as is and staidx0.mul gets one
        ' record per block of the 896 by 512 grid.
        StartServer(Repo.Combine("stubs/shard")).ExpandMap()

        Assert.Equal(File.ReadAllBytes(Path.Combine(Client, "map0.mul")), File.ReadAllBytes(Path.Combine(export, "map0.mul")))
        Assert.Equal(896 * 512 * 12, New FileInfo(Path.Combine(export, "staidx0.mul")).Length)
        Assert.Equal(Rec(&H200, 0, 0, 7), Entry(export, "staidx0.mul", "statics0.mul", 0))
        Assert.Equal(Rec(&H100, 1, 1, 5).Concat(Rec(&H101, 2, 2, -3)), Entry(export, "staidx0.mul", "statics0.mul", 1))
        Assert.Null(Entry(export, "staidx0.mul", "statics0.mul", 2))
        ' The readers read the export's own files (the client's are gone): block 1 holds cells
        ' (0..7, 8..15).
        For Each f As String In {"map0.mul", "staidx0.mul", "statics0.mul"}
            File.Delete(Path.Combine(Client, f))
        Next
        Dim m0 As New CMap(New FileInfo(Path.Combine(export, "map0.mul")), 0)
        ' Worked case: cell (2, 10) is in block 1 because x\8 = 0 and y\8 = 1, and the &H101
        ' record at local (2, 2) is that cell, so its Z of -3 is returned.
        Assert.Equal(-3S, m0.staticGet(2, 10, &H101, False))
        Assert.Equal(7S, m0.staticGet(0, 0, &H200, False))
        ' The static block reader gives 2 entries for cell (2, 10), as many as block 1's records.
        Assert.Equal(2, CStaticBlock.staticGet(New CUltimaOnlineClient(New DirectoryInfo(export)), 2, 10, 0).Length)
        Dim tile As CMap.MapTile = m0.mapCheck(1, 9)
        ' The tile's ID is read little-endian from bytes 227 and 228 and its Z as the signed byte
        ' 229, which is -27.
        Assert.Equal({BitConverter.ToInt16({227, 228}, 0), CShort(229 - 256)}, {tile.TileID, CShort(tile.Z)})
    End Sub

    <Fact>
    Public Sub MergeWithoutConflictsWritesExported()
        UsedArt(NewClient(Client))
        ' Gumps 0 to 9 are taken in the client; the source adds gump 20 through its verdata.
        Indexed(Client, "gumpidx.mul", "gumpart.mul", 65535, Enumerable.Range(0, 10).Select(Function(i) (i, {CByte(i)}, &H10001)).ToArray)
        ClientFiles.Verdata(Client, (4, &H7002, Art(9), 0))
        TileData(Client, (&H3002, "clou", 0))
        Radarcol(Client)
        ' Module1's fixed source folder "C:\Ultima Online 2D\ZyX" is relative off Windows.
        Dim zyx As String = NewClient(Path.Combine(Work, "C:", "Ultima Online 2D", "ZyX"), False)
        ' The source gives art &H7001 (item &H3001), gump 20 with extra &H10001, tiledata, radar
        ' colour &H421 and a map with one static, all of which must reach Exported.
        ClientFiles.Verdata(zyx, (4, &H7001, Art(&H7C00), 0), (12, 20, {1, 2, 3, 4}, &H10001))
        TileData(zyx, (&H3001, "hache zyx", 2))
        Radarcol(zyx, (&H7001, &H421S))
        Map(zyx, 2, (0, Rec(&H3001, 1, 1, 0), 0))
        Environment.CurrentDirectory = Work
        Dim winner As New CUltimaOnlineClient(New DirectoryInfo("C:\Ultima Online 2D\ZyX"))
        Dim uo As New CUltimaOnlineClient
        ' The source's map0 comes out as map1 with staidx1 and Statics1, and its verdata entries
        ' follow the client's own &H7002.
        uo.MergeWith(winner, New DirectoryInfo(uo.Path.FullName & "\Exported"))

        Dim exported As String = Path.Combine(Client, "Exported")
        Assert.Equal(File.ReadAllBytes(Path.Combine(zyx, "map0.mul")), File.ReadAllBytes(Path.Combine(exported, "map1.mul")))
        Assert.Equal(Rec(&H3001, 1, 1, 0), Entry(exported, "staidx1.mul", "Statics1.mul", 0))
        Dim v = ReadVerdata(Path.Combine(exported, "verdata.mul"))
        Assert.Equal({&H7002, &H7001, 20}, v.Select(Function(e) e.Index))
        Assert.Equal({Art(9), Art(&H7C00), New Byte() {1, 2, 3, 4}}, v.Select(Function(e) e.Data))
        Dim tiles As New Ultima.TileData(Path.Combine(exported, "tiledata.mul"))
        Assert.Equal({"hache zyx", "clou"}, {tiles.ItemTable(&H3001).m_Name, tiles.ItemTable(&H3002).m_Name})
        Assert.Equal(&H421S, BitConverter.ToInt16(File.ReadAllBytes(Path.Combine(exported, "Radarcol.mul")), &H7001 * 2))
        Assert.Contains("[itemdef 03001]" & vbCrLf & "Name=hache zyx", File.ReadAllText(Path.Combine(exported, "scripts.scp")))
        Assert.Contains("400 {402, 403} 0", File.ReadAllText(Path.Combine(exported, "Body.def")))
    End Sub

    <Fact>
    Public Sub ItemImageAndCreatureFrameTakeTheirHue()
        NewClient(Client)
        Indexed(Client, "artidx.mul", "art.mul", &H8000, (&H4100, Art(&H7C00, 0), 0))
        ' Hue 3 (hues.mul record 2) maps red level 31 to blue.
        Dim hues(707) As Byte
        hues(4 + 2 * 88 + 31 * 2) = &H1F
        File.WriteAllBytes(Path.Combine(Client, "hues.mul"), hues)
        ' Body 1, action 1, direction 1: a palette (colour 1 red), one frame 2x1 of colour 1.
        Dim anim As New MemoryStream
        Dim w As New BinaryWriter(anim)
        For i As Integer = 0 To 255
            ' Palette entry 1 is &H7C00, full red in RGB555; the other 255 entries are 0.
            w.Write(CShort(If(i = 1, &H7C00, 0)))
        Next
        ' Frame count 1 and its offset 8 (just past the count and offset), then the frame header:
        ' centre 0 and -1, width 2, height 1.
        w.Write(1) : w.Write(8) : w.Write(0S) : w.Write(-1S) : w.Write(2S) : w.Write(1S)
        ' One run of 2 pixels, their palette indices, then &H7FFF7FFF to end the frame.
        w.Write(2) : w.Write(New Byte() {1, 1}) : w.Write(&H7FFF7FFF)
        ' Body 1, action 1, direction 1 is index 1*110 + 1*5 + 1 = 116.
        Indexed(Client, "anim.idx", "anim.mul", 117, (116, anim.ToArray, 0))
        Dim shard As String = Path.Combine(Work, "shard")
        Directory.CreateDirectory(Path.Combine(shard, "scripts"))
        Directory.CreateDirectory(Path.Combine(shard, "save"))
        File.WriteAllText(Path.Combine(shard, "save", "spherechars.scp"), "[EOF]")
        File.WriteAllText(Path.Combine(shard, "save", "sphereworld.scp"), "[EOF]")
        ' Item 0100 uses art &H4100 with hue 3, i_plain reuses ID 0100 with a hue defname no
        ' script defines, and CHARDEF 01 takes hue 3 on body 1.
        File.WriteAllText(Path.Combine(shard, "scripts", "t.scp"), "[ITEMDEF 0100]" & vbLf & "DEFNAME=i_test" & vbLf & "COLOR=03" & vbLf & vbLf & "[ITEMDEF 0101]" & vbLf & "DEFNAME=i_plain" & vbLf & "ID=0100" & vbLf & "COLOR=color_unknown" & vbLf & vbLf & "[CHARDEF 01]" & vbLf & "DEFNAME=c_test" & vbLf & "COLOR=03" & vbLf & vbLf & "[EOF]" & vbLf)
        Dim server As CServer = StartServer(shard)

        Dim img As Drawing.Bitmap = CItemDef.GetItem("i_test", server.World).GetImage(server)
        ' Red 31 becomes blue 31, and 31 scaled to eight bits is 31*8 = 248 (&HF8), giving
        ' &HFF0000F8; the second pixel, colour 0, comes out as ARGB 0.
        Assert.Equal({&HFF0000F8, 0}, {img.GetPixel(0, 0).ToArgb, img.GetPixel(1, 0).ToArgb})
        ' An unknown hue defname leaves the image uncoloured.
        Assert.Equal(&HFFF80000, CItemDef.GetItem("i_plain", server.World).GetImage(server).GetPixel(0, 0).ToArgb)
        Dim frame As Drawing.Bitmap = CChardef.GetChar("c_test", server.World).GetAnimation(server.World)
        Assert.Equal({&HFF0000F8, &HFF0000F8}, {frame.GetPixel(0, 0).ToArgb, frame.GetPixel(1, 0).ToArgb})
    End Sub

    <Fact>
    Public Sub VerdataSavedOntoItsOwnFileReadsBack()
        Dim other As String = NewClient(Path.Combine(Work, "other"), False)
        ClientFiles.Verdata(other, (12, 9, {4, 5}, 1))
        ClientFiles.Verdata(NewClient(Client, False), (4, &H7001, {1, 2, 3}, 0))
        Dim v As New CVerdata(New CUltimaOnlineClient(New DirectoryInfo(Client)))
        ' The added entry is gump 9 with bytes {4, 5} and extra 1, taken from the other client's
        ' verdata.
        v.AddEntry(New CVerdata(New CUltimaOnlineClient(New DirectoryInfo(other))).VerdataData(0))
        ' The added entry is patched from its own file.
        Indexed(Client, "artidx.mul", "art.mul", &H8000)
        Indexed(Client, "gumpidx.mul", "gumpart.mul", 10)
        v.PatchVerdata(Client)
        Assert.Equal(New Byte() {4, 5}, Entry(Client, "gumpidx.mul", "gumpart.mul", 9))
        ' SaveAs targets the file v was read from; the reread checks that both entries keep their
        ' order, their bytes and gump 9's extra of 1.
        v.SaveAs(v.File)

        Dim back As New CVerdata(New CUltimaOnlineClient(New DirectoryInfo(Client)))
        Assert.Equal({&H7001, 9}, back.VerdataData.Select(Function(e) e.Index))
        Assert.Equal({New Byte() {1, 2, 3}, New Byte() {4, 5}}, back.VerdataData.Select(Function(e) e.GetData))
        Assert.Equal(1, back.VerdataData(1).Extra)
    End Sub

    <Fact>
    Public Sub RadarColSavesUnreadColoursAndReachesHighIds()
        Radarcol(NewClient(Client, False), (&H9001, &H123S))
        Dim radar As CRadarCol = New CUltimaOnlineClient(New DirectoryInfo(Client)).RadarCol
        Dim copy As String = Path.Combine(Work, "radarcol.copy")
        radar.SaveAs(New FileInfo(copy))
        ' The copy must equal the source byte for byte, including colours never read through
        ' GetColor.
        Assert.Equal(File.ReadAllBytes(Path.Combine(Client, "radarcol.mul")), File.ReadAllBytes(copy))
        Assert.Equal(&H123S, radar.GetColor(&H9001))
    End Sub

    <Fact>
    Public Sub FreeIdsLeaveOutArtGumpsAndVerdata()
        NewClient(Client, False)
        Indexed(Client, "artidx.mul", "art.mul", &H8000, (&H4001, Art(1), 0), (&H4002, Art(2), 0))
        Indexed(Client, "gumpidx.mul", "gumpart.mul", 65535, (0, {1}, 0))
        ClientFiles.Verdata(Client, (4, &H4003, Art(3), 0), (12, 4, {1}, 0))
        Dim uo As New CUltimaOnlineClient(New DirectoryInfo(Client))
        Dim items As List(Of Integer) = uo.GetAvailableItemIDs
        Assert.Equal({0, 4}, items.Take(2))
        ' Item IDs run 0 to &H3FFF (16384); art &H4001 and &H4002 and verdata art &H4003 take
        ' items 1, 2 and 3, so 16381 remain, starting 0, 4.
        Assert.Equal(16384 - 3, items.Count)
        Dim gumps As List(Of Integer) = uo.GetAvailableGumpIDs
        ' Gump 0 is in gumpart and gump 4 in verdata (file 12), so the free list starts 1, 2, 3,
        ' 5.
        Assert.Equal({1, 2, 3, 5}, gumps.Take(4))
    End Sub
End Class
