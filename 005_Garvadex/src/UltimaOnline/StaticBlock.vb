' Reads static items from staidx0.mul and statics0.mul in the client folder. The index holds a
' 12-byte entry per 8x8 block at offset (blockX * 512 + blockY) * 12, of which the lookup and the
' size are read. Each item in the data file is 7 bytes: a 16-bit tile ID, x, y and z bytes, and a
' 16-bit hue. GetAll reads every block of a 768 by 512 block grid into one CSector each, while
' staticGet returns the items of the block holding one coordinate.
Namespace UltimaOnline
    Public Class CSector
        Public Items() As CStaticBlock = New CStaticBlock() {}
    End Class
    Public Class CStaticBlock
        Private TileID As Short
        Private sX, sY, sZ As Byte
        Private Hue As Short
        Public Structure StaticBlock
            Public TileID As Short
            Public sX As Byte
            Public sY As Byte
            Public sZ As Byte
            Public Hue As Short
        End Structure
        Public Shared Function GetAll(UltimaOnline As CUltimaOnlineClient) As CSector()
            Dim IDX As Integer
            Dim TamanoStaticBlock As Integer
            Dim LibreIDX, LibreMUL As Integer
            Dim ESector() As CSector = New CSector(393216) {}
            Dim [ME] As Integer
            LibreIDX = FreeFile()
            FileOpen(LibreIDX, UltimaOnline.Path.FullName & "\staidx0.mul", OpenMode.Binary)
            LibreMUL = FreeFile()
            FileOpen(LibreMUL, UltimaOnline.Path.FullName & "\statics0.mul", OpenMode.Binary)
            ' The loop runs y outer and x inner, so sector y * 768 + x holds block (x, y). For
            ' example, x = 2, y = 1 is sector 770, read from index offset (2 * 512 + 1) * 12 =
            ' 12300, which the 1-based Seek takes as 12301.
            For y As Integer = 0 To 511
                For x As Integer = 0 To 767
                    ESector([ME]) = New CSector
                    ' Aproximar al 8
                    Dim _X As Integer = x * 8 \ 8
                    Dim _Y As Integer = y * 8 \ 8
                    ' Locate on StaIdx0.mul

                    IDX = (_X * 512) + _Y
                    IDX *= 12
                    IDX += 1
                    Seek(LibreIDX, IDX)
                    ' IDX now holds the data lookup. A negative lookup, such as -1 for a block
                    ' with no statics, leaves the sector with no items.
                    FileGet(LibreIDX, IDX)
                    FileGet(LibreIDX, TamanoStaticBlock)
                    If Not IDX < 0 Then
                        Seek(LibreMUL, IDX + 1)
                        ' The item count is the size divided by 7, rounded down; a size of 21
                        ' gives 3 items, read one after another from the lookup.
                        For I As Long = 0 To TamanoStaticBlock \ 7 - 1
                            ReDim Preserve ESector([ME]).Items(ESector([ME]).Items.Length)
                            Dim ID As Integer = UBound(ESector([ME]).Items)
                            ESector([ME]).Items(ID) = New CStaticBlock
                            FileGet(LibreMUL, ESector([ME]).Items(ID).TileID)
                            FileGet(LibreMUL, ESector([ME]).Items(ID).sX)
                            FileGet(LibreMUL, ESector([ME]).Items(ID).sY)
                            FileGet(LibreMUL, ESector([ME]).Items(ID).sZ)
                            FileGet(LibreMUL, ESector([ME]).Items(ID).Hue)
                        Next
                    End If
                    [ME] += 1
                Next
            Next
            FileClose(LibreIDX)
            FileClose(LibreMUL)
            Return ESector
        End Function
        Public Shared Function staticGet(UltimaOnlineClient As CUltimaOnlineClient, x As Integer, y As Integer, StaticID As Integer) As CStaticBlock()
            ' Starts empty, so a block whose size is under 7 returns a zero-length array rather
            ' than Nothing.
            Dim Statics As CStaticBlock() = New CStaticBlock(-1) {}
            Dim IDX As Integer
            Dim TamanoStaticBlock As Integer
            Dim LibreIDX, LibreMUL As Integer
            ' Aproximar al 8
            Dim _X As Integer = x \ 8
            ' For example, x = 20, y = 9 gives block (2, 1), and the same index position 12301 as
            ' in GetAll.
            Dim _Y As Integer = y \ 8
            ' Locate on StaIdx0.mul
            IDX = (_X * 512) + _Y
            IDX *= 12
            IDX += 1
            ' A negative offset returns Nothing before any file is opened.
            If IDX < 0 Then Return Nothing
            LibreIDX = FreeFile()
            FileOpen(LibreIDX, UltimaOnlineClient.Path.FullName & "\staidx0.mul", OpenMode.Binary)
            Seek(LibreIDX, IDX)
            ' IDX is reused to hold the lookup, because the block offset is no longer needed after
            ' the Seek.
            FileGet(LibreIDX, IDX)
            FileGet(LibreIDX, TamanoStaticBlock)
            FileClose(LibreIDX)
            ' Nothing means the block has no static data; otherwise the caller gets every item in
            ' the block, not only the one at (x, y).
            If IDX = -1 Then Return Nothing
            'Abro el statics0.mul
            LibreMUL = FreeFile()
            FileOpen(LibreMUL, UltimaOnlineClient.Path.FullName & "\statics0.mul", OpenMode.Binary)
            ' The +1 turns the 0-based lookup into VB's 1-based file position.
            Seek(LibreMUL, IDX + 1)
            For I As Long = 0 To TamanoStaticBlock \ 7 - 1
                ReDim Preserve Statics(Statics.Length)
                Dim ID As Integer = UBound(Statics)
                Statics(ID) = New CStaticBlock
                FileGet(LibreMUL, Statics(ID).TileID)
                FileGet(LibreMUL, Statics(ID).sX)
                FileGet(LibreMUL, Statics(ID).sY)
                FileGet(LibreMUL, Statics(ID).sZ)
                FileGet(LibreMUL, Statics(ID).Hue)

            Next
            FileClose(LibreMUL)
            Return Statics
        End Function
    End Class
End Namespace
