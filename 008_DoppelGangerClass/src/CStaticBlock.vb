''' <summary>
''' Reads static tile records from the index and data files under CServer.PathUO and rewrites their
''' tile ids through a list of old-to-new pairs. The pairs come from "old-new" text lines loaded by
''' the constructor or LoadRemplacementFile, and AddRemplacementID merges them so each old id
''' appears once. GetAll and staticGet find a sector's 12-byte index entry, then read Length \ 7
''' records of 7 bytes each from the data file. ReplaceAllTileID saves the pairs and copies the data
''' file with the ids replaced.
''' </summary>
Public Class CStaticBlock
    Inherits CScriptObj

    Public RemplacementIDs As New ArrayList

    Private TileID As Short
    Private sX As Byte
    Private sY As Byte
    Private sZ As Byte
    Private Hue As Short

    Public Class CRemplacementID
        Public oldID As Integer
        Public newID As Integer
    End Class

    Public Sub AddRemplacementID(ByVal oldId As Integer, ByVal newId As Integer)

        Dim rm As CRemplacementID

        For Each rm In RemplacementIDs
            ' A repeated old id overwrites the earlier target instead of adding a second pair. For
            ' example, adding 100-200 and then 100-300 leaves only 100-300.
            If rm.oldID = oldId Then
                rm.newID = newId
                Exit Sub
            End If
        Next

        rm = New CRemplacementID
        rm.oldID = oldId
        rm.newID = newId

        RemplacementIDs.Add(rm)

    End Sub

    Public Sub LoadRemplacementFile(ByVal path As String)

        Dim F As Integer = FreeFile()
        FileOpen(F, path, OpenMode.Binary)

        While EOF(F) = False

            Dim line As String = LineInput(F).Trim

            If line <> "" Then

                ' Lines without exactly one hyphen are skipped. Each side is passed through Eval.
                Dim Sp() As String = line.Split(CChar("-"))

                If Sp.Length = 2 Then
                    AddRemplacementID(Eval(Sp(0)), Eval(Sp(1)))
                End If

            End If

        End While

        FileClose(F)

    End Sub

    Public Structure StaticBlock
        Dim TileID As Short
        Dim sX As Byte
        Dim sY As Byte
        Dim sZ As Byte
        Dim Hue As Short
    End Structure

    Public Shared Function GetAll() As CSector()

        ' An upper bound of &H60000 gives 393217 slots, and the loops fill 512 x 768 = 393216 of
        ' them. Because j runs with X innermost, entry j is sector (j Mod 768, j \ 768).
        Dim All(&H60000) As CSector
        Dim j As Integer

        Dim ind1 As Integer = FreeFile()
        FileOpen(ind1, CServer.PathUO & "\StaIdx0.mul", OpenMode.Binary)
        Dim mul1 As Integer = FreeFile()
        FileOpen(mul1, CServer.PathUO & "\Statics0.mul", OpenMode.Binary)

        For sectY As Integer = 0 To 512 - 1
            For sectX As Integer = 0 To 768 - 1

                All(j) = New CSector

                Dim ssectX As Integer = CInt(sectX * 8) \ 8
                Dim ssectY As Integer = CInt(sectY * 8) \ 8

                ' The index is ordered by X, then Y, with 512 sectors per X. Each entry is 12
                ' bytes and Seek is 1-based, so sector (1, 0) is read at 512 * 12 + 1 = 6145.
                Dim SectorID As Integer = ssectX * 512 + ssectY

                SectorID = SectorID * 12 + 1

                Dim Lookup As Integer
                Dim Length As Integer

                Seek(ind1, SectorID)
                ' Only the first two 4-byte integers of the entry are read: the data offset and
                ' the byte length.
                FileGet(ind1, Lookup)
                FileGet(ind1, Length)

                ' A negative offset is skipped, and that sector gets no items added.
                If Lookup >= 0 Then

                    Seek(mul1, Lookup + 1)

                    Dim ss As Long
                    ' Each record is 7 bytes: tile id (2), x, y and z (1 each), and hue (2), read
                    ' in that order. A length of 70 therefore yields 10 blocks.
                    For ss = 0 To CLng(Length \ 7) - 1
                        ReDim Preserve All(j).Items(All(j).Items.Length)

                        Dim k As Integer = UBound(All(j).Items)

                        All(j).Items(k) = New CStaticBlock

                        FileGet(mul1, All(j).Items(k).TileID)
                        FileGet(mul1, All(j).Items(k).sX)
                        FileGet(mul1, All(j).Items(k).sY)
                        FileGet(mul1, All(j).Items(k).sZ)
                        FileGet(mul1, All(j).Items(k).Hue)

                    Next

                End If

                j += 1
            Next
        Next

        FileClose(ind1)
        FileClose(mul1)

        Return All

    End Function

    Public Shared Function staticGet(ByVal x As Integer, ByVal y As Integer, ByVal StaticID As Integer) As CStaticBlock()

        Dim ret(-1) As CStaticBlock

        ' For example, tile (20, 9) lies in sector (2, 1), which is index entry 2 * 512 + 1 =
        ' 1025, read at 1025 * 12 + 1 = 12301.
        Dim sectX As Integer = CInt(x) \ 8
        Dim sectY As Integer = CInt(y) \ 8

        Dim SectorID As Integer = sectX * 512 + sectY

        SectorID = SectorID * 12 + 1

        Dim Lookup As Integer
        Dim Length As Integer

        If SectorID < 0 Then Return Nothing

        Dim ind1 As Integer = FreeFile()
        FileOpen(ind1, CServer.PathUO & "\StaIdx0.mul", OpenMode.Binary)
        Seek(ind1, SectorID)
        FileGet(ind1, Lookup)
        FileGet(ind1, Length)
        FileClose(ind1)

        ' Returns Nothing for an offset of -1, but an empty array when the length is under 7.
        If Lookup = -1 Then Return Nothing

        Dim mul1 As Integer = FreeFile()
        FileOpen(mul1, CServer.PathUO & "\Statics0.mul", OpenMode.Binary)
        Seek(mul1, Lookup + 1)

        Dim ss As Long
        For ss = 0 To CLng(Length \ 7) - 1
            ReDim Preserve ret(ret.Length)

            Dim k As Integer = UBound(ret)
            ret(k) = New CStaticBlock()

            FileGet(mul1, ret(k).TileID)
            FileGet(mul1, ret(k).sX)
            FileGet(mul1, ret(k).sY)
            FileGet(mul1, ret(k).sZ)
            FileGet(mul1, ret(k).Hue)

        Next

        FileClose(mul1)

        Return ret

    End Function

    Public Sub ReplaceAllTileID(ByVal oldpath As String, ByVal newpath As String)

        Dim rm As CRemplacementID
        Dim sb As StaticBlock
        Dim X, Y, F As Integer

        If RemplacementIDs.Count = 0 Then
            Exit Sub
        End If

        ' Now export the file :
        F = FreeFile()
        ' The current pairs overwrite the text file first, so the next instance's constructor
        ' reloads them.
        FileOpen(F, Environment.CurrentDirectory & "\Export\Data\remplacementID.txt", OpenMode.Output)

        For Each rm In RemplacementIDs
            PrintLine(F, CInt(rm.oldID) & "-" & CInt(rm.newID))
        Next

        FileClose(F)

        X = FreeFile()

        FileOpen(X, oldpath, OpenMode.Binary)

        Y = FreeFile()

        FileOpen(Y, newpath, OpenMode.Binary)

        ' StaticBlock has the same field layout as a record, so each FileGet and FilePut moves one
        ' 7-byte record.
        While EOF(X) = False
            FileGet(X, sb)

            ' All pairs are checked in list order without stopping, so chained pairs apply in
            ' turn. With 100-200 followed by 200-300, tile 100 ends as 300. CShort throws if a new
            ' id exceeds 32767.
            For Each rm In RemplacementIDs
                If sb.TileID = rm.oldID Then sb.TileID = CShort(rm.newID)
            Next

            FilePut(Y, sb)
        End While

        FileClose(Y)
        FileClose(X)

    End Sub

    Public Sub ReplaceAllTileID()

        ReplaceAllTileID(CServer.PathUO & "\Statics0.mul", CServer.PathUO & "\Statics0.new")

    End Sub

    Public Sub New()

        ' Without the text file the instance starts with no pairs, and ReplaceAllTileID then does
        ' nothing.
        If System.IO.File.Exists(Environment.CurrentDirectory & "\Export\Data\remplacementID.txt") = False Then Exit Sub

        Dim F As Integer = FreeFile()
        FileOpen(F, Environment.CurrentDirectory & "\Export\Data\remplacementID.txt", OpenMode.Input)

        While EOF(F) = False

            Dim line As String = LineInput(F).Trim

            If line <> "" Then

                Dim Sp() As String = line.Split(CChar("-"))

                If Sp.Length = 2 Then
                    AddRemplacementID(Eval(Sp(0)), Eval(Sp(1)))
                End If

            End If

        End While

        FileClose(F)

    End Sub

End Class
