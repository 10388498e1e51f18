' Holds the radar color table, one 16-bit value per item ID from 0 to 65535. The table is loaded
' from the file on the first read or write through the default Colors property, edited in memory,
' and written back by Save or SaveAs. GetRadarColColorForTileID instead reads one entry straight
' from the file on each call, so it does not see unsaved edits.
Namespace UltimaOnline
    Public Class CRadarCol : Inherits CMulFile
        ''' <summary>
        ''' Nothing means the table is not yet loaded; Colors and SaveAs check this and call
        ''' LoadColors first.
        ''' </summary>
        Private xColors() As Int16 = Nothing
        Private xFile As System.IO.FileInfo
        Public Sub New(File As IO.FileInfo)
            xFile = File
        End Sub
        Private Sub LoadColors()
            Dim fs As New System.IO.FileStream(xFile.FullName, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
            Dim br As New System.IO.BinaryReader(fs)
            ' Holds 65536 entries of 2 bytes each. The file must hold at least 131072 bytes, or
            ' ReadInt16 throws EndOfStreamException.
            ReDim xColors(65535)
            For i As Integer = 0 To 65535
                xColors(i) = br.ReadInt16
            Next
            fs.Close()
        End Sub
        ''' <summary>
        ''' ItemID reaches all 65536 entries. A negative ID throws IndexOutOfRangeException.
        ''' </summary>
        Default Public Property Colors(ItemID As Integer) As Short
            Set(ByVal value As Short)
                If xColors Is Nothing Then LoadColors()
                xColors(ItemID) = value
            End Set
            Get
                If xColors Is Nothing Then LoadColors()
                Return xColors(ItemID)
            End Get
        End Property
        Public Function GetRadarColColorForTileID(ByRef TileID As Short) As Short
            Dim Result As Int16
            Dim handle As Int16 = FreeFile()
            Dim Tile As Short = TileID
            FileOpen(handle, xFile.FullName, OpenMode.Binary)
            ' VB Seek positions are 1-based, so entry n starts at byte n * 2 + 1. For example,
            ' TileID 10 reads the two bytes starting at position 21.
            Seek(handle, Tile * 2 + 1)
            FileGet(handle, Result)
            FileClose(handle)
            Return Result
        End Function
        Public Sub New(UltimaOnlineClient As CUltimaOnlineClient)
            ' Only builds the path to radarcol.mul; nothing is read until the first color access.
            Me.New(New System.IO.FileInfo(UltimaOnlineClient.Path.FullName & "\" & "radarcol.mul"))
        End Sub
        Public Sub SetColor(ItemID As Integer, Color As Short)
            Colors(ItemID) = Color
        End Sub
        Public Function GetColor(ItemID As Integer) As Short
            Return Colors(ItemID)
        End Function
        Public Sub Save()
            SaveAs(xFile)
        End Sub
        Public Sub SaveAs(Fch As System.IO.FileInfo)
            If xColors Is Nothing Then LoadColors()
            ' OpenOrCreate does not truncate. The 131072 bytes written replace the start of an
            ' existing file, and any bytes past that remain.
            Dim fs As New System.IO.FileStream(Fch.FullName, System.IO.FileMode.OpenOrCreate, IO.FileAccess.Write, IO.FileShare.Write)
            Dim bw As New System.IO.BinaryWriter(fs)
            For Each Color In xColors
                bw.Write(Color)
            Next
            fs.Close()
        End Sub
    End Class
End Namespace
