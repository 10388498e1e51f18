' Reads static-object records through StaIdx0.mul, which holds a 12-byte entry per 8x8 block whose
' first two Integers give a 0-based offset into Statics0.mul and a byte length, and Statics0.mul,
' which holds 7-byte records. GetAll walks every block and staticGet reads one.
' LoadRemplacementFile fills the old-to-new ID list from text, and ReplaceAllTileID then copies
' Statics0.mul to Statics0.new, applying that list to each record.
Imports System.IO

Partial Public Class CStaticBlock
    Inherits CScriptObj

    ''' <summary>
    ''' The pairs are applied in list order, so with 1-2 then 2-3 a tile 1 ends up as 3.
    ''' </summary>
    Private RemplacementID As New ArrayList
    Private TileID As Int16
    Private sX As Byte
    Private sY As Byte
    Private sZ As Byte
    Private Hue As Int16

    Public Class CRemplacementID
        Public oldID As Integer
        Public newID As Integer
    End Class

    Public Function AddRemplacementID(ByVal oldId As Integer, ByVal newId As Integer)

        Dim tmpNewRempla As New CRemplacementID()
        tmpNewRempla.oldID = oldId
        tmpNewRempla.newID = newId

        RemplacementID.Add(tmpNewRempla)

    End Function

    Public Sub LoadRemplacementFile(ByVal path As String)

        Dim FileHandle As Integer = FreeFile()
        FileOpen(FileHandle, path, OpenMode.Binary)

        Do While EOF(FileHandle) = False

            Dim Line As String = LineInput(FileHandle).Trim
            If Not (Line = "") Then
                ' Only lines with exactly one dash are used; "5-6-7" or "5" is skipped. Each side
                ' goes through Eval and is converted to Integer.
                Dim arrLine() As String = Line.Split("-")
                If arrLine.Length = 2 Then
                    AddRemplacementID(CType(Eval(arrLine(0)), Integer), CType(Eval(arrLine(1)), Integer))
                End If
            End If
        Loop

        FileClose(FileHandle)

    End Sub

    Public Shared Function GetAll() As CSector()

        ' 393216 is 768 by 512 blocks; the array bound adds one more slot, which the loops never
        ' assign and which stays Nothing.
        Dim return_val As CSector() = New CSector(393216) {}

        Dim indexX As Integer

        Dim VirtualX As Integer

        Dim indexY As Integer

        Dim VirtualY As Integer

        Dim IdxHandle As Integer

        Dim StaticsHandle As Integer

        Dim tmpSectorDataLocation As Integer

        Dim tmpSectorDataScale As Integer

        IdxHandle = FreeFile()
        FileOpen(IdxHandle, CServer.PathUO & "\StaIdx0.mul", OpenMode.Binary)

        StaticsHandle = FreeFile()
        FileOpen(StaticsHandle, CServer.PathUO & "\Statics0.mul", OpenMode.Binary)

        ' Init Sector
        Dim curSector As Integer = 0

        ' Y Sector
        For indexY = 0 To 511 Step 1

            ' X Sector
            For indexX = 0 To 767 Step 1

                'init sector
                return_val(curSector) = New CSector()

                'calc offset
                VirtualY = ((indexX * 8) \ 8)
                VirtualX = ((indexY * 8) \ 8)

                'calc pos
                tmpSectorDataLocation = VirtualY
                ' The index is laid out by X column of 512 blocks. For example, indexX 2 and
                ' indexY 3 give (2*512+3)*12+1 = 12337, where the +1 makes the byte offset a
                ' 1-based Seek position.
                tmpSectorDataLocation *= 512
                tmpSectorDataLocation += VirtualX
                tmpSectorDataLocation *= 12
                tmpSectorDataLocation += 1

                'seek 
                Seek(IdxHandle, tmpSectorDataLocation)

                'copy data
                FileGet(IdxHandle, tmpSectorDataLocation)
                ' Only offset and length are read; the next iteration seeks again, so the third
                ' field of the entry is never used.
                FileGet(IdxHandle, tmpSectorDataScale)

                'does it exist?
                If tmpSectorDataLocation >= 0 Then

                    ' A negative offset marks a block with no statics. Otherwise the +1 converts
                    ' the 0-based data offset for Seek, and each 7-byte record adds one
                    ' CStaticBlock.
                    Seek(StaticsHandle, tmpSectorDataLocation + 1)
                    Dim i As Long

                    ' The loop runs Scale \ 7 times, e.g. 14 bytes gives 2 reads of 7 bytes
                    ' (2+1+1+1+2).
                    For i = 0 To tmpSectorDataScale \ 7 - 1
                        ReDim Preserve return_val(curSector).Items(return_val(curSector).Items.Length)
                        With return_val(curSector)

                            Dim item As Integer = UBound(.Items)
                            .Items(item) = New CStaticBlock

                            FileGet(StaticsHandle, .Items(item).TileID)
                            FileGet(StaticsHandle, .Items(item).sX)
                            FileGet(StaticsHandle, .Items(item).sY)
                            FileGet(StaticsHandle, .Items(item).sZ)
                            FileGet(StaticsHandle, .Items(item).Hue)

                        End With
                    Next i

                End If

                ' curSector equals indexY*768+indexX, so the array is ordered row by row while the
                ' index file is read column by column.
                curSector += 1
            Next indexX
        Next indexY

        FileClose(IdxHandle)
        FileClose(StaticsHandle)

        Return return_val

    End Function

    Public Shared Function staticGet(ByVal x As Integer, ByVal y As Integer, ByVal StaticID As Integer) As CStaticBlock()

        Dim finalData As CStaticBlock() = New CStaticBlock() {}
        Dim tmpSectorDataScale As Integer
        Dim tmpSectorDataLocation As Integer

        Dim curX As Integer
        Dim curY As Integer

        ' Same index math as GetAll. For example, x 100 and y 50 give block 12,6 and position
        ' (12*512+6)*12+1 = 73801.
        curX = (x \ 8)
        curY = (y \ 8)

        'calculate the sector in the file
        tmpSectorDataLocation = curX
        tmpSectorDataLocation *= 512
        tmpSectorDataLocation += curY
        tmpSectorDataLocation *= 12
        tmpSectorDataLocation += 1

        'invalid
        If tmpSectorDataLocation < 0 Then
            ' Negative coordinates can produce a negative position; Nothing is returned then
            ' instead of an empty array.
            Return Nothing
        End If

        'find the sectormap offset
        Dim Handle As Integer
        Handle = FreeFile()
        FileOpen(Handle, CServer.PathUO & "\StaIdx0.mul", OpenMode.Binary)

        'get the sector map offset
        Seek(Handle, tmpSectorDataLocation)
        FileGet(Handle, tmpSectorDataLocation)
        'get the sector map size
        FileGet(Handle, tmpSectorDataScale)

        FileClose(Handle)
        ' An offset of -1 leaves staticGet unassigned, so the caller also gets Nothing for an
        ' empty block.
        If tmpSectorDataLocation = -1 Then
            Exit Function
        End If

        Handle = FreeFile()
        FileOpen(Handle, CServer.PathUO & "\Statics0.mul", OpenMode.Binary)

        Seek(Handle, tmpSectorDataLocation + 1)
        Dim i As Long
        For i = 0 To tmpSectorDataScale \ 7 - 1
            ReDim Preserve finalData(finalData.Length)
            Dim item As Integer = UBound(finalData)
            finalData(item) = New CStaticBlock

            FileGet(Handle, finalData(item).TileID)
            FileGet(Handle, finalData(item).sX)
            FileGet(Handle, finalData(item).sY)
            FileGet(Handle, finalData(item).sZ)
            FileGet(Handle, finalData(item).Hue)
        Next i

        FileClose(Handle)

        staticGet = finalData

    End Function

    Public Sub ReplaceAllTileID()

        ' With no pairs loaded, Statics0.new is not created at all.
        If RemplacementID.Count = 0 Then Exit Sub

        Dim staticHandle As Integer = FreeFile()
        FileOpen(staticHandle, CServer.PathUO & "\Statics0.mul", OpenMode.Binary)

        Dim staticNewHandle As Integer = FreeFile()
        ' Output goes to Statics0.new and Statics0.mul is left as it is; an existing
        ' Statics0.new is removed first, since Binary mode does not truncate it.
        If File.Exists(CServer.PathUO & "\Statics0.new") Then File.Delete(CServer.PathUO & "\Statics0.new")
        FileOpen(staticNewHandle, CServer.PathUO & "\Statics0.new", OpenMode.Binary)

        Dim tmpBlock As StaticBlock
        Dim NewId As CRemplacementID
        Do While EOF(staticHandle) = False
            ' FileGet fills the structure fields in order (Short, three Bytes, Short), consuming
            ' one 7-byte record per pass until end of file.
            FileGet(staticHandle, tmpBlock)
            For Each NewId In RemplacementID
                If tmpBlock.TileID = NewId.oldID Then
                    ' A newID outside the Short range throws OverflowException here.
                    tmpBlock.TileID = CType(NewId.newID, Short)
                End If
            Next
            FilePut(staticNewHandle, tmpBlock)
        Loop

        FileClose(staticNewHandle)
        FileClose(staticHandle)

    End Sub

    ''' <summary>
    ''' Same 7-byte layout as the CStaticBlock fields, read and written as one unit by
    ''' ReplaceAllTileID.
    ''' </summary>
    Public Structure StaticBlock
        Public TileID As Short
        Public sX As Byte
        Public sY As Byte
        Public sZ As Byte
        Public Hue As Short
    End Structure

End Class
