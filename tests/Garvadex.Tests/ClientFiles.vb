Imports Garvadex.UltimaOnline

''' <summary>
''' Writes small game client files in the layouts of shared/UO-FORMATS.md, and reads index entries
''' back.
''' </summary>
Public Module ClientFiles
    ''' <summary>A client folder with the sample body.def, bodyconv.def and skills; it becomes the
    ''' registry's client folder when register is set.</summary>
    Public Function NewClient(ByVal dir As String, Optional ByVal register As Boolean = True) As String
        Directory.CreateDirectory(dir)
        For Each name As String In {"body.def", "bodyconv.def", "Skills.idx", "Skills.mul"}
            File.Copy(Repo.Combine("stubs/client/" & name), Path.Combine(dir, name))
        Next
        If register Then Call New CUltimaOnlineClient(New DirectoryInfo(dir)).WriteUoPath(New DirectoryInfo(dir))
        Return dir
    End Function

    ''' <summary>An index of count records (free slots -1) and its data file. The blocks go to the
    ''' data file in the order given, each after 4 unused bytes.</summary>
    Public Sub Indexed(ByVal dir As String, ByVal idx As String, ByVal mul As String, ByVal count As Integer, ByVal ParamArray blocks() As (Index As Integer, Data As Byte(), Extra As Integer))
        Dim index(count * 12 - 1) As Byte
        For i As Integer = 0 To index.Length - 1
            index(i) = &HFF
        Next
        Using data As New BinaryWriter(File.Create(Path.Combine(dir, mul)))
            For Each b In blocks
                data.Write(0)
                Dim rec() As Integer = {CInt(data.BaseStream.Position), b.Data.Length, b.Extra}
                Buffer.BlockCopy(rec, 0, index, b.Index * 12, 12)
                data.Write(b.Data)
            Next
        End Using
        File.WriteAllBytes(Path.Combine(dir, idx), index)
    End Sub

    ''' <summary>The data of index entry i, or Nothing for a free slot.</summary>
    Public Function Entry(ByVal dir As String, ByVal idx As String, ByVal mul As String, ByVal i As Integer) As Byte()
        Dim index() As Byte = File.ReadAllBytes(Path.Combine(dir, idx))
        Dim lookup As Integer = BitConverter.ToInt32(index, i * 12)
        If lookup = -1 Then Return Nothing
        Return File.ReadAllBytes(Path.Combine(dir, mul)).Skip(lookup).Take(BitConverter.ToInt32(index, i * 12 + 4)).ToArray
    End Function

    ''' <summary>A static art picture one row high, one pixel per RGB555 colour.</summary>
    Public Function Art(ByVal ParamArray colors() As Short) As Byte()
        Dim ms As New MemoryStream
        Dim w As New BinaryWriter(ms)
        w.Write(0) : w.Write(CShort(colors.Length)) : w.Write(1S) : w.Write(0S)
        w.Write(0S) : w.Write(CShort(colors.Length))
        For Each c As Short In colors
            w.Write(c)
        Next
        w.Write(0)
        Return ms.ToArray
    End Function

    Public Sub TileData(ByVal dir As String, ByVal ParamArray items() As (ID As Integer, Name As String, Flags As Integer))
        Dim data(1036287) As Byte
        For Each it In items
            Dim pos As Integer = 428032 + (it.ID \ 32) * 1188 + 4 + (it.ID Mod 32) * 37
            BitConverter.GetBytes(it.Flags).CopyTo(data, pos)
            Text.Encoding.ASCII.GetBytes(it.Name).CopyTo(data, pos + 17)
        Next
        File.WriteAllBytes(Path.Combine(dir, "tiledata.mul"), data)
    End Sub

    Public Sub Verdata(ByVal dir As String, ByVal ParamArray entries() As (FileID As Integer, Index As Integer, Data As Byte(), Extra As Integer))
        Using w As New BinaryWriter(File.Create(Path.Combine(dir, "verdata.mul")))
            Dim lookup As Integer = 4 + 20 * entries.Length
            w.Write(entries.Length)
            For Each e In entries
                w.Write(e.FileID) : w.Write(e.Index) : w.Write(lookup) : w.Write(e.Data.Length) : w.Write(e.Extra)
                lookup += e.Data.Length
            Next
            For Each e In entries
                w.Write(e.Data)
            Next
        End Using
    End Sub

    Public Sub Radarcol(ByVal dir As String, ByVal ParamArray colors() As (Index As Integer, Color As Short))
        Dim data(131071) As Byte
        For Each c In colors
            BitConverter.GetBytes(c.Color).CopyTo(data, c.Index * 2)
        Next
        File.WriteAllBytes(Path.Combine(dir, "radarcol.mul"), data)
    End Sub

    ''' <summary>A 7-byte statics record: id, x, y, z, hue.</summary>
    Public Function Rec(ByVal id As Short, ByVal x As Byte, ByVal y As Byte, ByVal z As SByte) As Byte()
        Return BitConverter.GetBytes(id).Concat({x, y, CByte(z And &HFF), 0, 0}).ToArray
    End Function

    ''' <summary>map0.mul of the given 196-byte blocks, and a full staidx0.mul / statics0.mul for
    ''' the 7168x4096 map the code assumes for any map0.mul other than 77,070,336 bytes.</summary>
    Public Sub Map(ByVal dir As String, ByVal mapBlocks As Integer, ByVal ParamArray statics() As (Index As Integer, Data As Byte(), Extra As Integer))
        File.WriteAllBytes(Path.Combine(dir, "map0.mul"), Enumerable.Range(0, mapBlocks * 196).Select(Function(i) CByte(i Mod 251)).ToArray)
        Indexed(dir, "staidx0.mul", "statics0.mul", 896 * 512, statics)
    End Sub
End Module
