' Wraps one installed client folder, found through the registry or given by the caller, and lazily
' builds the art, gump, verdata, radar colour, tile data and body definition readers over it, each
' with this object as owner. MergeWith is the main path. It reserves or reassigns a second
' client's item and gump IDs against this client's free slots, and rewrites this client's tile
' data, radar colours and body definitions to match. It then expands and renumbers the source map
' and statics into a target folder and saves every changed file there. DefragUOFile compacts
' index/data file pairs through RebuildUoFile, and progress and conflicts are reported through the
' Message event.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Drawing

Namespace UltimaOnline

Public Class CUltimaOnlineClient

#Region "Fields"

    ''' <summary>
    ''' Client folder; stays Nothing when the parameterless constructor finds no registry entry, and
    ''' members that build file names from Path.FullName then throw NullReferenceException.
    ''' </summary>
    Private xPath As DirectoryInfo = Nothing
    ''' <summary>
    ''' Set only by GetDefaultUoPath when the path came from a KR key; the Directory constructor
    ''' leaves it False, so WriteUoPath then targets the 1.0 key.
    ''' </summary>
    Private xIsKingdomReborn As Boolean = False
    ''' <summary>
    ''' The x64 variants below point into Wow6432Node and are chosen when this process runs as
    ''' 64-bit (see Is64Bit); the x86 paths are used otherwise.
    ''' </summary>
    Private Const UORegPath_KR_x86 As String = "SOFTWARE\Origin Worlds Online\Ultima Online\KR Legacy Beta"
    Private Const UORegPath_KR_x64 As String = "SOFTWARE\Wow6432Node\Origin Worlds Online\Ultima Online\KR Legacy Beta"
    Private Const UORegPath_UOML_x86 As String = "SOFTWARE\Origin Worlds Online\Ultima Online\1.0"
    Private Const UORegPath_UOML_x64 As String = "SOFTWARE\Wow6432Node\Origin Worlds Online\Ultima Online\1.0"

    Private xArtwork As CArtWork = Nothing
    Private xGumpArt As CGumpArt = Nothing

#End Region

    ''' <summary>
    ''' GetDefaultUoPath also sets xIsKingdomReborn as a side effect; an empty result leaves xPath
    ''' as Nothing.
    ''' </summary>
    Public Sub New()
        Dim UoPath As String
        UoPath = GetDefaultUoPath()

        If UoPath <> "" Then
            xPath = New DirectoryInfo(GetDefaultUoPath())
        End If
    End Sub

    ''' <summary>
    ''' Uses the given folder as is; no registry access happens here, so IsKingdomReborn stays
    ''' False.
    ''' </summary>
    Sub New(ByVal Directory As DirectoryInfo)
        xPath = Directory
    End Sub

    Public ReadOnly Property Path() As DirectoryInfo
        Get
            Return xPath
        End Get
    End Property

    Public ReadOnly Property Is64Bit() As Boolean
        Get
            ' Reports the bitness of the running process, not of Windows: a 32-bit process on
            ' 64-bit Windows gets False and uses the plain SOFTWARE paths, which Windows redirects
            ' for such processes.
            Return IntPtr.Size >= 8
        End Get
    End Property

    Public ReadOnly Property IsKingdomReborn() As String
        Get
            ' Returned as the text "True" or "False"; the If tests in WriteUoPath convert that
            ' text back to a Boolean.
            Return CStr(xIsKingdomReborn)
        End Get
    End Property

    Public Sub WriteUoPath(ByVal Dir As DirectoryInfo)
        Dim reg As RegistryKey

        If Not Is64Bit Then
            If IsKingdomReborn Then
                ' CreateSubKey makes sure the key exists and its handle is closed at once; the key
                ' is then reopened writable into reg.
                CloseKey(My.Computer.Registry.LocalMachine.CreateSubKey(UORegPath_KR_x86))
                reg = My.Computer.Registry.LocalMachine.OpenSubKey(UORegPath_KR_x86, True)
            Else
                CloseKey(My.Computer.Registry.LocalMachine.CreateSubKey(UORegPath_UOML_x86))
                reg = My.Computer.Registry.LocalMachine.OpenSubKey(UORegPath_UOML_x86, True)
            End If
        Else
            If IsKingdomReborn Then
                CloseKey(My.Computer.Registry.LocalMachine.CreateSubKey(UORegPath_KR_x64))
                reg = My.Computer.Registry.LocalMachine.OpenSubKey(UORegPath_KR_x64, True)
            Else
                CloseKey(My.Computer.Registry.LocalMachine.CreateSubKey(UORegPath_UOML_x64))
                reg = My.Computer.Registry.LocalMachine.OpenSubKey(UORegPath_UOML_x64, True)
            End If
        End If

        If reg IsNot Nothing Then
            reg.SetValue("InstCDPath", Dir.FullName)
            reg.SetValue("StartExePath", Dir.FullName & "\uo.exe")
            reg.SetValue("PatchExePath", Dir.FullName & "\uopatch.exe")
            reg.SetValue("ExePath", Dir.FullName & "\client.exe")
            reg.Close()
            xPath = Dir
        End If

    End Sub

    ''' <summary>
    ''' Accepts Nothing so callers can pass CreateSubKey's result straight in.
    ''' </summary>
    Private Sub CloseKey(ByVal key As RegistryKey)
        If key IsNot Nothing Then
            key.Close()
        End If
    End Sub

    ''' <summary>
    ''' Tries the 1.0 key first and falls back to the KR key only when StartExePath there is missing
    ''' or empty; only a non-empty KR value sets xIsKingdomReborn. Returns the folder part, or an
    ''' empty string when neither key yields a value.
    ''' </summary>
    Private Function GetDefaultUoPath() As String
        Dim objReg As RegistryKey
        Dim strValue As String = ""

        If Is64Bit Then
            objReg = My.Computer.Registry.LocalMachine.OpenSubKey(UORegPath_UOML_x64, False)

            If objReg IsNot Nothing Then
                strValue = CStr(objReg.GetValue("StartExePath", ""))
            End If

            If strValue Is Nothing OrElse strValue = "" Then
                objReg = My.Computer.Registry.LocalMachine.OpenSubKey(UORegPath_KR_x64, False)

                If objReg IsNot Nothing Then
                    strValue = CStr(objReg.GetValue("StartExePath", ""))
                End If

                If strValue IsNot Nothing AndAlso Not (strValue = "") Then
                    xIsKingdomReborn = True
                End If
            End If
        Else
            objReg = My.Computer.Registry.LocalMachine.OpenSubKey(UORegPath_UOML_x86, False)

            If objReg IsNot Nothing Then
                strValue = CStr(objReg.GetValue("StartExePath", ""))
            End If

            If strValue Is Nothing OrElse strValue = "" Then
                objReg = My.Computer.Registry.LocalMachine.OpenSubKey(UORegPath_KR_x86, False)

                If objReg IsNot Nothing Then
                    strValue = CStr(objReg.GetValue("StartExePath", ""))
                End If

                If strValue IsNot Nothing AndAlso Not (strValue = "") Then
                    xIsKingdomReborn = True
                End If
            End If
        End If

        If Not (strValue = "") Then
            strValue = Left(strValue, Len(strValue) - 7)
        End If

        If strValue Is Nothing Then
            strValue = ""
        End If

        Return strValue
    End Function

    ''' <summary>
    ''' Compacts a data file against its index. Each 12-byte index record holds an offset, a length
    ''' and a third value; every record whose offset is not -1 has its bytes copied, in index order,
    ''' to a new file named sourcemul plus _2, and the record is rewritten to point at the copy's
    ''' position. Gaps and bytes no record points to are dropped. The index is patched in place,
    ''' then the original data file is deleted and the copy takes its name.
    ''' </summary>
    Public Sub RebuildUoFile(ByVal sourceidx As String, ByVal sourcemul As String)
        Dim uofile As New FileInfo(sourcemul)
        Dim idxfile As New FileInfo(sourceidx)

        Dim strmmul As New FileStream(sourcemul, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
        Dim strmmul2 As New FileStream(sourcemul & "_2", FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite)

        'idxFile operations
        Dim strmIDX As New FileStream(sourceidx, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite)
        Dim memIDX As BinaryReader = New BinaryReader(strmIDX)
        Dim memIDXw As BinaryWriter = New BinaryWriter(strmIDX)

        Dim memoryart2 As BinaryWriter = New BinaryWriter(strmmul2)

        Dim memoryart As BinaryReader = New BinaryReader(strmmul)
        Dim ofs, length, shift As Integer
        Dim data As Byte()

        memoryart2.Seek(0, SeekOrigin.Begin)

        ' Record i starts at byte i*12; trailing bytes after the last full record are ignored,
        ' e.g. a 40-byte index gives records 0 to 2.
        For i As Integer = 0 To strmIDX.Length \ 12 - 1
            strmIDX.Seek(i * 12, SeekOrigin.Begin)

            ofs = memIDX.ReadInt32()
            length = memIDX.ReadInt32()
            shift = memIDX.ReadInt32()


            ' Offset -1 marks an empty slot; its record is left as it is and nothing is copied.
            If ofs <> -1 Then
                ' Read art data for IDX file
                strmmul.Seek(ofs, SeekOrigin.Begin)
                data = memoryart.ReadBytes(length)

                ' Write idx data for artworks
                strmIDX.Seek(i * 12, SeekOrigin.Begin)
                ' Converting the Long position throws OverflowException once the copy grows past
                ' Int32.MaxValue bytes.
                memIDXw.Write(CType(strmmul2.Position, Integer))
                ' Length and the third value are written back unchanged; only the offset moves.
                memIDXw.Write(CType(length, Integer))
                memIDXw.Write(CType(shift, Integer))

                ' write art on disk
                memoryart2.Write(data)
            End If
        Next

        ' All three streams are closed first because the delete and rename below act on these
        ' files.
        strmmul.Close()
        strmIDX.Close()
        strmmul2.Close()

        uofile.Delete()

        ' strmmul2.Name is the full path of the copy, while RenameFile takes only the new name, so
        ' the file stays in the same folder.
        My.Computer.FileSystem.RenameFile(strmmul2.Name, uofile.Name)

    End Sub

    ''' <summary>
    ''' Free item IDs in this client: ArtWork's free slots minus every item ID this client's verdata
    ''' already patches. Art verdata indices carry an offset of 16384, so index 16500 takes item ID
    ''' 116 off the list.
    ''' </summary>
    Public Function GetAvailableItemIDs() As List(Of Integer)
        Dim IDList As List(Of Integer)

        IDList = ArtWork.GetFreeItemIDSlot()

        If Verdata IsNot Nothing Then
            ' Check all item entry withh itemID >= 0x4000
            For Each block As CVerdataEntry In Verdata.VerdataData
                If block.FileID = CVerdata.TFileID.Art AndAlso block.Index >= 16384 Then
                    Dim idx As Integer = block.Index - 16384
                    If IDList.Contains(idx) Then
                        IDList.Remove(idx)
                    End If
                End If
            Next
        End If

        Return IDList
    End Function

    ''' <summary>
    ''' Same as GetAvailableItemIDs for gumps, except that gump verdata indices equal gump IDs with
    ''' no offset.
    ''' </summary>
    Public Function GetAvailableGumpIDs() As List(Of Integer)
        Dim IDList As List(Of Integer)

        IDList = GumpArt.GetFreeGumpIDSlot()

        If Verdata IsNot Nothing Then
            ' Check all gump entries
            For Each block As CVerdataEntry In Verdata.VerdataData
                If block.FileID = CVerdata.TFileID.GumpArt Then
                    Dim idx As Integer = block.Index
                    If IDList.Contains(idx) Then
                        IDList.Remove(idx)
                    End If
                End If
            Next
        End If

        Return IDList
    End Function

    ''' <summary>
    ''' ArtWork, GumpArt, Verdata, Bodydef and BodyConv are each built on first access with this
    ''' client as owner and then cached.
    ''' </summary>
    Public ReadOnly Property ArtWork() As CArtWork
        Get
            If xArtwork Is Nothing Then
                xArtwork = New CArtWork(Me)
            End If
            Return xArtwork
        End Get
    End Property

    Public ReadOnly Property GumpArt() As CGumpArt
        Get
            If xGumpArt Is Nothing Then
                xGumpArt = New CGumpArt(Me)
            End If
            Return xGumpArt
        End Get
    End Property

    ''' <summary>
    ''' WithEvents routes BlockPatched to VerdataBlockPatched; assigning a new object moves the
    ''' handler to it, and assigning Nothing detaches it.
    ''' </summary>
    Private WithEvents xVerdata As CVerdata = Nothing

    Public ReadOnly Property Verdata() As CVerdata
        Get
            If xVerdata Is Nothing Then
                xVerdata = New CVerdata(Me)
            End If
            Return xVerdata
        End Get
    End Property

    Private WithEvents xRadarcol As CRadarCol = Nothing

    Public ReadOnly Property RadarCol() As CRadarCol
        Get
            ' Unlike the cached readers above, this stays Nothing while radarcol.mul is missing
            ' and is checked again on every access; a Nothing Path throws here.
            If xRadarcol Is Nothing AndAlso IO.File.Exists(Path.FullName & "\radarcol.mul") Then
                xRadarcol = New CRadarCol(Me)
            End If
            Return xRadarcol
        End Get
    End Property

    Private WithEvents xTiledata As CTileDataInfo

    Public ReadOnly Property TileData() As CTileDataInfo
        Get
            ' Stays Nothing while tiledata.mul is missing from Path, as RadarCol does.
            If xTiledata Is Nothing AndAlso IO.File.Exists(Path.FullName & "\tiledata.mul") Then
                xTiledata = New CTileDataInfo(Me)
            End If
            Return xTiledata
        End Get
    End Property

    ''' <summary>
    ''' Merge all files for the other client
    ''' </summary>
    ''' <param name="SrcMulFiles">Client with mul file</param>
    ''' <param name="TargetDir">Full directory to export the clients</param>
    ''' <remarks>Target directory must be EMPTY</remarks>
    Public Sub MergeWith(ByVal SrcMulFiles As CUltimaOnlineClient, ByVal TargetDir As DirectoryInfo)
        ' 1. Verify ID conflict for artwork
        Dim ArtworkAvailableIDs As List(Of Integer)
        ' This client is the target and SrcMulFiles the source; both change in memory, since
        ' source verdata entries are renumbered in place. Both clients need tiledata.mul and
        ' radarcol.mul in their folders, because TileData and RadarCol return Nothing otherwise.
        Dim GumpsAvailableIDs As List(Of Integer)
        ' Gump IDs in this list are never moved; their entries get Lookup -1 instead.
        Dim ForbiddenList() As Integer = {1800, 2000, 2001, 2006, 2007, 2008, 2009, 2010, 2011, 2012, 2013, 2014, 2015, 2016, 2017, 2018, 2019, 2020, 2021, 2022, 2023, 2024, 2025, 2026, 2027, 2028, 2029, 2030, 2031, 2032, 2033, 2051, 2052, 2053, 2054, 2055, 2056, 2057, 2060, 2061, 2062, 2070, 2140, 2150, 2160, 2161, 2162, 2163, 2170, 2310, 2321, 5500, 5507, 5508, 5509, 5510, 5511, 5512, 5513, 5514, 5515, 5516, 5517, 5518, 5519, 5520, 5521, 5522, 5523, 5524, 5525, 5526, 5527, 5536, 6143}
        ' Collects old-to-new item ID pairs that are applied to the statics after the map expand.
        Dim StaticsReplacer As New CStaticReplacer()
        Dim AnimNotInStatics As Integer() = New Integer(-1) {}
        ' Reassignment ranges: a gump below 50000 may take any free ID; 50000 to 50399 only one
        ' inside that block; 50400 to 59998 only one from 51400 (NewAreaStart + 1000) to 59998;
        ' from 59999 up IDs are kept.
        Const AreaStart As Integer = 50000
        Const NewAreaStart As Integer = 50400
        Const NewAreaEnd As Integer = 59999
        ' Parallel lists: GumpConflict1(k) and GumpConflict2(k) hold the old and new ID of one
        ' moved gump, both minus 50000; artworkConflict1 and artworkConflict2 pair each processed
        ' art entry's new and original item ID.
        Dim GumpConflict1 As New List(Of Integer)
        Dim GumpConflict2 As New List(Of Integer)
        Dim artworkConflict1 As New List(Of Integer)
        Dim artworkConflict2 As New List(Of Integer)
        ' Source IDs already free in this client; they keep their number and leave the free lists
        ' so no reassignment hands them out.
        Dim overTargetList As New List(Of Integer)
        Dim overTargetGumpList As New List(Of Integer)

        If Not TargetDir.Exists Then
            TargetDir.Create()
        End If

        ' The free lists come from this client, not from the source.
        ArtworkAvailableIDs = GetAvailableItemIDs()
        GumpsAvailableIDs = GetAvailableGumpIDs() ' You could also add some other specific blocks like gumpartLD, and the 2nd and 3rd anims.

        ' The first pass only reserves IDs; nothing is renumbered until the second pass.
        For Each E As CVerdataEntry In SrcMulFiles.Verdata.VerdataData
            Select Case E.FileID
                Case CVerdata.TFileID.Art
                    ' Have a specific itemID > 0x3FFF ?
                    If E.Index >= 16384 Then
                        Dim itemid As Integer = E.Index - 16384
                        If ArtworkAvailableIDs.Contains(itemid) Then
                            'OK, its free, we remove ID from free list
                            overTargetList.Add(itemid)
                            ArtworkAvailableIDs.Remove(itemid)
                        End If
                    End If
                Case CVerdata.TFileID.GumpArt
                    Dim gumpid As Integer = E.Index
                    If GumpsAvailableIDs.Contains(gumpid) Then
                        'OK, its free, we remove ID from free list
                        overTargetGumpList.Add(gumpid)
                        GumpsAvailableIDs.Remove(gumpid)
                    End If
                    
            End Select
        Next
                    
        ' Add OverTarget entry to this Destination Verdata
        RaiseEvent Message(Me, New ClientMessageEventArgs("Moving verdata entries..."))
        ' The second pass renumbers each source entry; the array is indexed directly because the
        ' body also edits entries other than the current one.
        For i As Integer = 0 To SrcMulFiles.Verdata.VerdataData.Length - 1
                    
                    
            Dim E As CVerdataEntry
                    
            E = SrcMulFiles.Verdata.VerdataData(i)
            Dim newID, NewGumpID, oldItemID, newIndex As Integer
            Dim newAnim, actualAnim As String
                    
                    
            newAnim = ""
            actualAnim = ""
            Select Case E.FileID
                Case CVerdata.TFileID.Art
                    ' Have a specific itemID > 0x3FFF ?
                    Select Case E.Index
                        ' An art entry with Index from 0 to 16384 stops the merge with an
                        ' exception; only the item range above that offset is handled.
                        Case 0 To 16384
                            Throw New Exception("TEST")
                    End Select
                    ' That'll be moved as there's an entry in the verdata...
                    ' But its potentially to ReAssign
                    Dim itemid As Integer
                    Dim SrcTileInfo As Ultima.ItemData
                    oldItemID = E.Index
                    itemid = oldItemID - 16384
                    newID = itemid
                    ' Source tile data is read under the original ID before any move and is later
                    ' written to this client under newID.
                    SrcTileInfo = SrcMulFiles.TileData.GetTileData(itemid)

                    ' A reserved ID keeps its number. Otherwise an occupied ID gets the last entry
                    ' of the free list, e.g. item 3616 taken here with 3900 last in the list
                    ' becomes 3900, and 3900 leaves the list.
                    If overTargetList.Contains(itemid) Then
                        ' ID is free in this client, keep it
                    ElseIf Not ArtworkAvailableIDs.Contains(newID) Then
                        ' Take the last free ID
                        newID = ArtworkAvailableIDs.Item(ArtworkAvailableIDs.Count - 1)
                        ArtworkAvailableIDs.RemoveAt(ArtworkAvailableIDs.Count - 1)
                    End If


                    ' Check if we still need this ID
                    For Each block As CVerdataEntry In Verdata.VerdataData
                        If block.FileID = CVerdata.TFileID.Art AndAlso block.Index = newID + 16384 Then
                            ' It was use, check its conflict
                            Dim blocktiledata As Ultima.ItemData = Me.TileData.GetTileData(newID)
                            Throw New Exception("Can't move ItemID# " & itemid & " (" & SrcTileInfo.m_Name & ") to " & newID & " (" & blocktiledata.m_Name & ") already in use.")
                        End If
                    Next

                    ' Item ID 0, or a chosen ID of 0, also aborts the merge.
                    If itemid > 0 AndAlso newID > 0 Then
                        ' If there was no conflict, we must continue
                    Else
                        Throw New Exception("")
                    End If

                    ' Stored back with the 16384 offset, so item 3900 is written as index 20284.
                    newIndex = newID
                    newIndex += 16384
                    ' Applique la modification à l'entrée
                    E.Index = newIndex
                    If Not (itemid = newID) Then
                        Dim tileinfo As Ultima.ItemData
                        ' Looked up in this client's tile data under the source ID, to name the
                        ' item that caused the move.
                        tileinfo = Me.TileData.GetTileData(itemid)

                        RaiseEvent Message(Me, New ClientMessageEventArgs("Conflict " & SrcTileInfo.m_Name & " and " & tileinfo.m_Name & " on ID# " & itemid & ". Assigned new ID " & newID))
                        ' Records 3616 to 3900 so statics that reference the old ID can be
                        ' rewritten after the map expand.
                        StaticsReplacer.AddRemplacementID(itemid, newID)
                    Else
                        RaiseEvent Message(Me, New ClientMessageEventArgs("Moved ItemID " & SrcTileInfo.m_Name & " without conflict"))
                    End If
                                
                    ' *****************
                    '       Radarcol Move
                    ' *****************
                    Dim radarcolval As Short = SrcMulFiles.RadarCol.GetColor(oldItemID)
                    ' On both sides radar colours are indexed by the offset art index, not the
                    ' item ID.
                    RadarCol.SetColor(newIndex, radarcolval)
                                
                    ' Need to set the Tiledata
                    artworkConflict1.Add(newID)
                    artworkConflict2.Add(itemid)
                    Me.TileData.SetTileData(newID, SrcTileInfo)
                Case CVerdata.TFileID.GumpArt
                    Dim gumpid As Integer = E.Index

                    If ForbiddenList.Contains(gumpid) Then
                        E.Lookup = -1
                    Else
                        NewGumpID = gumpid
                                
                        If overTargetGumpList.Contains(NewGumpID) Then
                            ' ID is free in this client, keep it
                        ElseIf Not GumpsAvailableIDs.Contains(NewGumpID) Then
                            ' Below 50000 the first free ID is taken; an empty free list makes
                            ' Item(0) throw ArgumentOutOfRangeException.
                            If (E.Index < AreaStart) Then
                                NewGumpID = GumpsAvailableIDs.Item(0)
                                GumpsAvailableIDs.RemoveAt(0)
                            ElseIf (E.Index) < NewAreaStart Then
                                ' Takes the first free ID inside 50000 to 50399; the loop exits
                                ' right after RemoveAt, so the shifted indices are never read.
                                For i1 As Integer = 0 To GumpsAvailableIDs.Count - 1
                                    If GumpsAvailableIDs.Item(i1) >= AreaStart AndAlso GumpsAvailableIDs.Item(i1) < NewAreaStart Then
                                        NewGumpID = GumpsAvailableIDs.Item(i1)
                                        GumpsAvailableIDs.RemoveAt(i1)
                                        Exit For
                                    End If
                                Next
                                ' NewGumpID still equal to gumpid means no free slot was found;
                                ' the entry is disabled with Lookup -1 and keeps its index.
                                If NewGumpID = gumpid Then
                                    RaiseEvent Message(Me, New ClientMessageEventArgs("ERROR: Too many gumps with simple anim *********************************"))
                                    E.Lookup = -1
                                Else
                                    ' The companion entry 10000 above the gump moves with it:
                                    ' 50010 moved to 50020 turns entry 60010 into 60020. The scan
                                    ' covers the whole source verdata, so it can change entries
                                    ' the outer loop has not reached yet.
                                    For Each ReplacementE As CVerdataEntry In SrcMulFiles.Verdata.VerdataData
                                        If ReplacementE.FileID = CVerdata.TFileID.GumpArt AndAlso ReplacementE.Index = gumpid + 10000 Then
                                            ReplacementE.Index = NewGumpID + 10000
                                        End If
                                    Next
                                End If
                            ElseIf (E.Index) < NewAreaEnd Then
                                ' Same search, but only inside 51400 to 59998; IDs 50400 to 51399
                                ' are never handed out here.
                                For i1 As Integer = 0 To GumpsAvailableIDs.Count - 1
                                    If GumpsAvailableIDs.Item(i1) >= NewAreaStart + 1000 AndAlso GumpsAvailableIDs.Item(i1) < NewAreaEnd Then
                                        NewGumpID = GumpsAvailableIDs.Item(i1)
                                        GumpsAvailableIDs.RemoveAt(i1)
                                        Exit For
                                    End If
                                Next
                                If NewGumpID = gumpid Then
                                    RaiseEvent Message(Me, New ClientMessageEventArgs("ERROR: Too many gumps with complex anim *********************************"))
                                    E.Lookup = -1
                                Else
                                    For Each ReplacementE As CVerdataEntry In SrcMulFiles.Verdata.VerdataData
                                        If ReplacementE.FileID = CVerdata.TFileID.GumpArt AndAlso ReplacementE.Index = gumpid + 10000 Then
                                            ReplacementE.Index = NewGumpID + 10000
                                        End If
                                    Next
                                End If
                            Else
                                ' Dont move gump >= 59999
                            End If
                        End If
                        ' E.g. 50010 moved to 50020 records 10 and 20, the values the anim pass
                        ' below compares with m_anim.
                        If Not (gumpid = NewGumpID) Then
                            RaiseEvent Message(Me, New ClientMessageEventArgs("Conflict on gump with " & gumpid & ", moved to " & NewGumpID))
      
                            ' Set the animation conflict to change (exclude for >= 60000)
                            If gumpid >= 50000 Then
                                GumpConflict1.Add(gumpid - 50000)
                                GumpConflict2.Add(NewGumpID - 50000)
                            End If
                        End If
                        ' Assigned even when unchanged; this index is what the verdata copy
                        ' further down writes out.
                        E.Index = NewGumpID
                    End If
            End Select
        Next
                     
        ' Change action for anim conflict
        For Each zanimitemid As Integer In artworkConflict1
            Dim tileinfo As Ultima.ItemData
            Dim oldanimid As Integer
            Dim newanimid As Integer
                        
            tileinfo = Me.TileData.GetTileData(zanimitemid)
            oldanimid = tileinfo.m_anim
            newanimid = artworkConflict2(artworkConflict1.IndexOf(zanimitemid))

            If oldanimid > 0 AndAlso tileinfo.m_Quality > 0 Then
                ' Se rassurer que l'ID de l'animation =/= 0 ET que c'est equipable
                ' Verifier que le id d'animation change (équipable ET anim à 0)
                If GumpConflict1.Contains(oldanimid) Then
                    ' Find the index old animation to verify which is used in GumpConflict2
                    Dim newindex As Integer
                                
                    newindex = GumpConflict1.IndexOf(oldanimid)
                    tileinfo.m_anim = GumpConflict2(newindex)
                    Me.TileData.SetTileData(zanimitemid, tileinfo)
                                
                    ' *** BODY.DEF CONVERSION FOR ANIM, SAME CODE AS CONV
                    Dim SrcBodydef As CBodyDefEntry
                                
                    SrcBodydef = SrcMulFiles.Bodydef.GetBodyEntryForAnim(oldanimid)
                    If SrcBodydef IsNot Nothing Then
                        SrcBodydef.BaseID = tileinfo.m_anim
                        Bodydef.BodyDefs.Add(SrcBodydef)
                    End If
                End If
            End If
        Next
                    
        ' Remap map from map0.mul
        RaiseEvent Message(Me, New ClientMessageEventArgs("Expanding map from 6144x4095 to 7168x096..."))
        ' The map comes from the source client, and the expanded output goes to TargetDir rather
        ' than to either client folder.
        Dim SrcMap0 As New CMap(New IO.FileInfo(SrcMulFiles.Path.FullName & "\map0.mul"), 0)
        SrcMap0.ExpandMap(New Size(7168, 4096), TargetDir)
        RaiseEvent Message(Me, New ClientMessageEventArgs("Map expand completed on '" & TargetDir.FullName & "'"))
                           
        ' *** Change tile index
        My.Computer.FileSystem.RenameFile(TargetDir.FullName & "\statics0.mul", "Statics0.old")
        ' The renames here require ExpandMap to have left map0.mul, statics0.mul and staidx0.mul
        ' in TargetDir, since RenameFile throws on a missing file. Statics pass through a
        ' temporary .old file because ReplaceAllTileID reads one file and writes another.
        RaiseEvent Message(Me, New ClientMessageEventArgs("Change statics on the map for moved itemID..."))
        StaticsReplacer.ReplaceAllTileID(New IO.FileInfo(TargetDir.FullName & "\Statics0.old"), New IO.FileInfo(TargetDir.FullName & "\Statics0.mul"))
        IO.File.Delete(TargetDir.FullName & "\Statics0.old")
        ' An existing map1 set in TargetDir is deleted first, because RenameFile fails when the
        ' new name already exists.
        If IO.File.Exists(TargetDir.FullName & "\Statics1.mul") Then
            IO.File.Delete(TargetDir.FullName & "\Statics1.mul")
        End If
        If IO.File.Exists(TargetDir.FullName & "\staidx1.mul") Then
            IO.File.Delete(TargetDir.FullName & "\staidx1.mul")
        End If
        If IO.File.Exists(TargetDir.FullName & "\map1.mul") Then
            IO.File.Delete(TargetDir.FullName & "\map1.mul")
        End If
        My.Computer.FileSystem.RenameFile(TargetDir.FullName & "\Statics0.mul", "Statics1.mul")
        My.Computer.FileSystem.RenameFile(TargetDir.FullName & "\staidx0.mul", "staidx1.mul")
        My.Computer.FileSystem.RenameFile(TargetDir.FullName & "\map0.mul", "map1.mul")

        ' Export radarcol colors
        RaiseEvent Message(Me, New ClientMessageEventArgs("Saving Radarcol..."))
        ' Saves this client's radar colours, which now include the colours copied from the source.
        RadarCol.SaveAs(New IO.FileInfo(TargetDir.FullName & "\Radarcol.mul"))
               

        ' Copy required verdata entry (mostly mobile conflict like 0x190 which wear on UOML with verdata)

        If Verdata IsNot Nothing Then
            ' Source entries with FileID 1, 2, 13 or 14 are skipped; each other entry is appended
            ' to this client's verdata with the index and Lookup set above.
            For Each entry As CVerdataEntry In SrcMulFiles.Verdata.VerdataData
                Select Case entry.FileID
                    Case 14
                        ' We dont want to copy those
                    Case 13
                    Case 2
                    Case 1
                    Case Else
                        Verdata.AddEntry(entry)
                End Select
            Next
        End If

        ' Always change body.def
        Bodydef.SaveAs(New IO.FileInfo(TargetDir.FullName & "\Body.def"))

        ' *** Save all file converted

        RaiseEvent Message(Me, New ClientMessageEventArgs("Saving Verdata..."))
        Verdata.SaveAs(New IO.FileInfo(TargetDir.FullName & "\verdata.mul"))

        RaiseEvent Message(Me, New ClientMessageEventArgs("Saving TileData..."))
        TileData.SaveAs(New IO.FileInfo(TargetDir.FullName & "\tiledata.mul"))

        RaiseEvent Message(Me, New ClientMessageEventArgs("Exporting New Items Script..."))
        ' Only art entries in this client's verdata whose item ID was processed in the second pass
        ' end up in the script.
        ExportVerdataScript(New IO.FileInfo(TargetDir.FullName & "\scripts.scp"), artworkConflict1)

        ' *** Release handle to allow access for other project dev
        xVerdata = Nothing
        ' After the reset above, the next Verdata access builds a fresh CVerdata from Path, so the
        ' in-memory verdata changes are gone; the other readers keep theirs.
        RaiseEvent Message(Me, New ClientMessageEventArgs("Merge completed and exported to '" & TargetDir.FullName & "' !"))
    End Sub

    ''' <summary>
    ''' Writes one itemdef block for each art entry in this client's verdata whose item ID (index
    ''' minus 16384) is in ItemIDs, replacing any existing file. Items with a positive m_anim and
    ''' m_Quality get type and SUBSECTION from m_Quality; the rest become t_door when flag
    ''' &amp;H20000000 is set, else t_normal.
    ''' </summary>
    Public Sub ExportVerdataScript(ByVal ScriptFile As FileInfo, ByVal ItemIDs As List(Of Integer))
        Dim filename As String
        Dim fileid As Integer

        filename = ScriptFile.FullName

        If ScriptFile.Exists Then
            ScriptFile.Delete()
        End If
        ' Uses the VB file-number API; FreeFile returns an unused number, which FileClose releases
        ' at the end.
        fileid = FreeFile()
        FileOpen(fileid, filename, OpenMode.Output, OpenAccess.Write)
        For Each F As CVerdataEntry In Verdata.VerdataData
            If F.FileID = CVerdata.TFileID.Art AndAlso F.Index >= 16384 Then
                Dim itemid As Integer = F.Index - 16384
                If ItemIDs.Contains(itemid) Then
                    ' Ecrire un nouvelle entrée de ScpTiledata eux sein meme 
                    ' ajouté href aussi !
                    Dim item As Ultima.ItemData = TileData.GetTileData(itemid)

                    PrintLine(fileid, "")
                    PrintLine(fileid, "[itemdef " & Common.NumericToHexa(itemid) & "]")
                    ' Name= uses the trimmed name and is left out when it is blank, while
                    ' Description= below tests the untrimmed name, so a name of only spaces gives
                    ' no Name line but a Description of spaces.
                    If Not (item.m_Name.Trim = "") Then
                        PrintLine(fileid, "Name=" & item.m_Name.Trim)
                    End If
                    PrintLine(fileid, "")
                    PrintLine(fileid, "CATEGORY=ZyX")
                    If item.m_anim > 0 AndAlso item.m_Quality > 0 Then
                        Select Case item.m_Quality
                            Case 1
                                PrintLine(fileid, "type=t_weapon_sword")
                                PrintLine(fileid, "SUBSECTION=Armes")
                            Case 2
                                PrintLine(fileid, "type=t_armor")
                                PrintLine(fileid, "SUBSECTION=Bouclier")
                            Case 3
                                PrintLine(fileid, "type=t_armor")
                                PrintLine(fileid, "SUBSECTION=Souliers")
                            Case 4
                                PrintLine(fileid, "type=t_armor")
                                PrintLine(fileid, "SUBSECTION=Pantalons")
                            Case 5
                                PrintLine(fileid, "type=t_armor")
                                PrintLine(fileid, "SUBSECTION=Chemise et chantails")
                            Case 6
                                PrintLine(fileid, "type=t_armor")
                                PrintLine(fileid, "SUBSECTION=Chapeaux et casques")
                            Case 7
                                PrintLine(fileid, "type=t_armor")
                                PrintLine(fileid, "SUBSECTION=Gants")
                            Case 8
                                PrintLine(fileid, "type=t_clothing")
                                PrintLine(fileid, "SUBSECTION=Bagues")
                            Case 10
                                PrintLine(fileid, "type=t_armor")
                                PrintLine(fileid, "SUBSECTION=Gorget ou colier")
                            Case 11
                                PrintLine(fileid, "type=t_hair")
                                PrintLine(fileid, "SUBSECTION=Cheveux")
                            Case 12
                                PrintLine(fileid, "type=t_armor")
                                PrintLine(fileid, "SUBSECTION=Apron")
                            Case 13
                                PrintLine(fileid, "type=t_armor")
                                PrintLine(fileid, "SUBSECTION=Chest")
                            Case 14
                                PrintLine(fileid, "type=t_armor")
                                PrintLine(fileid, "SUBSECTION=Wrist")
                            Case 16
                                PrintLine(fileid, "type=T_BEARD")
                                PrintLine(fileid, "SUBSECTION=Barbe")
                            Case 17
                                PrintLine(fileid, "type=t_armor")
                                PrintLine(fileid, "SUBSECTION=Tunique")
                            Case 18
                                PrintLine(fileid, "type=t_armor")
                                PrintLine(fileid, "SUBSECTION=Boucle d'oreilles")
                            Case 19
                                PrintLine(fileid, "type=t_armor")
                                PrintLine(fileid, "SUBSECTION=Bras")
                            Case 20
                                PrintLine(fileid, "type=t_clothing")
                                PrintLine(fileid, "SUBSECTION=Cape")
                            Case 22
                                PrintLine(fileid, "type=t_clothing")
                                PrintLine(fileid, "SUBSECTION=Robes")
                            Case 23
                                PrintLine(fileid, "type=t_clothing")
                                PrintLine(fileid, "SUBSECTION=Jupes ou kilts")
                            Case 24
                                PrintLine(fileid, "type=t_armor")
                                PrintLine(fileid, "SUBSECTION=Jambes")
                            ' Every m_Quality value not listed above, such as 9, lands here.
                            Case Else ' 15 + 21 = 2 handed bloodwood and yew wood
                                PrintLine(fileid, "type=t_armor")
                                PrintLine(fileid, "SUBSECTION=Wearable")
                        End Select

                    Else
                        If (item.m_Flags And &H20000000) = &H20000000 Then
                            PrintLine(fileid, "type=t_door")
                        Else
                            PrintLine(fileid, "type=t_normal")
                        End If
                        PrintLine(fileid, "SUBSECTION=Decoration")
                    End If
                    If Not (item.m_Name = "") Then
                        PrintLine(fileid, "Description=" & item.m_Name)
                    Else
                        ' Without a name, the item ID in hex serves as the description.
                        PrintLine(fileid, "Description=" & Common.NumericToHexa(itemid))
                    End If
                    PrintLine(fileid, "")
                    PrintLine(fileid, "// ************************************* ")
                End If
            End If
        Next
        FileClose(fileid)
    End Sub

#Region "region defrag"

    ''' <summary>
    ''' Compacts the art, gump and anim files of Path one pair after another; each pair must exist
    ''' there, since RebuildUoFile opens both files with FileMode.Open.
    ''' </summary>
    Public Sub DefragUOFile()

        RaiseEvent Message(Me, New ClientMessageEventArgs("Rebuilding Artworks..."))
        RebuildUoFile(Path.FullName & "\artidx.mul", Path.FullName & "\art.mul")

        RaiseEvent Message(Me, New ClientMessageEventArgs("Rebuilding Gumps..."))
        RebuildUoFile(Path.FullName & "\gumpidx.mul", Path.FullName & "\gumpart.mul")

        RaiseEvent Message(Me, New ClientMessageEventArgs("Rebuilding Anims..."))
        RebuildUoFile(Path.FullName & "\anim.idx", Path.FullName & "\anim.mul")

        RaiseEvent Message(Me, New ClientMessageEventArgs("Defrag finished."))
    End Sub

#End Region

#Region "ms event"

    ''' <summary>
    ''' Carries progress, conflict and error text from MergeWith, DefragUOFile and verdata patches;
    ''' raising it with no handler attached does nothing.
    ''' </summary>
    Public Event Message(ByVal sender As Object, ByVal e As ClientMessageEventArgs)

    ''' <summary>
    ''' Holds the message text, set once in the constructor and then only readable.
    ''' </summary>
    Public Class ClientMessageEventArgs
        Inherits EventArgs

        Public ReadOnly Property Message() As String
            Get
                Return xMessage
            End Get
        End Property

        Private xMessage As String = ""

        Public Sub New(ByVal Msg As String)
            xMessage = Msg
        End Sub

    End Class


#End Region

#Region "Bodyconv"

    Private xBodydef As CBodyDef
    Private xBodyConv As CBodyConv

    ''' <summary>
    ''' Relays each BlockPatched event from the verdata as a Message; FileIDs other than the four
    ''' mapped here show an empty name.
    ''' </summary>
    Private Sub VerdataBlockPatched(ByVal sender As Object, ByVal e As CVerdata.PatchedEventArgs) Handles xVerdata.BlockPatched
        Dim Sfilename As String = ""
        Select Case e.Block.FileID
            Case CVerdata.TFileID.AnimMul
                Sfilename = "Anim"
            Case CVerdata.TFileID.AnimData
                Sfilename = "AnimData"
            Case CVerdata.TFileID.Art
                Sfilename = "Art"
            Case CVerdata.TFileID.GumpArt
                Sfilename = "Gumps"
        End Select
        RaiseEvent Message(Me, New ClientMessageEventArgs("Verdata patched FileID = " & Sfilename & ", Index = " & e.Block.Index))
    End Sub

    Public ReadOnly Property Bodydef() As CBodyDef
        Get
            If xBodydef Is Nothing Then
                xBodydef = New CBodyDef(Me)
            End If
            Return xBodydef
        End Get
    End Property

    Public ReadOnly Property BodyConv() As CBodyConv
        Get
            If xBodyConv Is Nothing Then
                xBodyConv = New CBodyConv(Me)
            End If
            Return xBodyConv
        End Get
    End Property

#End Region

End Class

End Namespace
