' Stand-in for the third-party game-client-file reader library (namespace Ultima), which no
' package registry serves. It holds only the members the project calls, and it reads the client's
' own file layouts: tiledata.mul, artidx.mul/art.mul, hues.mul and anim.idx/anim.mul. Every file is
' found in the game client's folder (Client.GetFilePath). Bitmaps are 32-bit ARGB.
Namespace Ultima

    ''' <summary>Tile flag bits of tiledata.mul that the project tests.</summary>
    <Flags()> Public Enum TileFlag As Integer
        None = 0
        Weapon = &H2
        Wall = &H10
        Surface = &H200
        Bridge = &H400
        Wearable = &H400000
        Armor = &H8000000
        Roof = &H10000000
        Door = &H20000000
    End Enum

    ''' <summary>One item record of tiledata.mul. The fields are in file order.</summary>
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
    End Structure

    ''' <summary>One land record of tiledata.mul.</summary>
    Public Structure LandData
        Public Name As String
        Public Flags As TileFlag
        Public TextureID As Short
    End Structure

    ''' <summary>Classic tiledata.mul: 16384 land records, then 16384 item records, in blocks of
    ''' 32 records that each start with an Int32 header.</summary>
    Public Class TileData
        Public ItemTable(&H3FFF) As ItemData
        Public LandTable(&H3FFF) As LandData

        Public Sub New(ByVal path As String)
            Using br As New BinaryReader(File.OpenRead(If(Client.FindFile(path), path)))
                For i As Integer = 0 To &H3FFF
                    If i Mod 32 = 0 Then br.ReadInt32()
                    LandTable(i).Flags = CType(br.ReadInt32(), TileFlag)
                    LandTable(i).TextureID = br.ReadInt16()
                    LandTable(i).Name = ReadName(br)
                Next
                For i As Integer = 0 To &H3FFF
                    If i Mod 32 = 0 Then br.ReadInt32()
                    With ItemTable(i)
                        .m_Flags = br.ReadInt32()
                        .m_Weight = br.ReadByte()
                        .m_Quality = br.ReadByte()
                        .m_unknown1 = br.ReadInt16()
                        .m_unknown2 = br.ReadByte()
                        .m_Quantity = br.ReadByte()
                        .m_anim = br.ReadInt16()
                        .m_unknown3 = br.ReadByte()
                        .m_hue = br.ReadByte()
                        .m_unknown4 = br.ReadByte()
                        .m_unknown5 = br.ReadByte()
                        .m_Height = br.ReadByte()
                        .m_Name = ReadName(br)
                    End With
                Next
            End Using
        End Sub

        ''' <summary>A 20-byte NUL-padded ANSI name, cut at the first NUL ("" when blank).</summary>
        Friend Shared Function ReadName(ByVal br As BinaryReader) As String
            Dim b() As Byte = br.ReadBytes(20)
            Dim n As Integer = Array.IndexOf(b, CByte(0))
            If n < 0 Then n = b.Length
            Return Text.Encoding.GetEncoding(28591).GetString(b, 0, n)
        End Function
    End Class

    ''' <summary>The game client's folder, read from the registry the way the project's
    ''' CUltimaOnlineClient reads it.</summary>
    Public NotInheritable Class Client
        Private Shared ReadOnly Keys() As String = {"SOFTWARE\Origin Worlds Online\Ultima Online\1.0",
                                                    "SOFTWARE\Origin Worlds Online\Ultima Online\KR Legacy Beta"}

        ''' <summary>Full path of a file in the client's folder, or Nothing when there is no
        ''' client folder or no such file. The file name is matched without regard to case.</summary>
        Public Shared Function GetFilePath(ByVal name As String) As String
            For Each key As String In Keys
                ' A 64-bit process reads the keys that a 32-bit installer wrote under Wow6432Node.
                Dim subKey As String = If(IntPtr.Size >= 8, key.Replace("SOFTWARE\", "SOFTWARE\Wow6432Node\"), key)
                Using reg As RegistryKey = Registry.LocalMachine.OpenSubKey(subKey, False)
                    If reg IsNot Nothing Then
                        ' StartExePath is "<folder>\uo.exe".
                        Dim exe As String = CStr(reg.GetValue("StartExePath", ""))
                        Dim cut As Integer = If(exe Is Nothing, -1, exe.LastIndexOfAny({"\"c, "/"c}))
                        If cut > 0 Then Return FindFile(exe.Substring(0, cut) & "\" & name)
                    End If
                End Using
            Next
            Return Nothing
        End Function

        ''' <summary>The path itself when the file exists, else a file of its folder whose name
        ''' differs only in case, else Nothing. Joins made with "\" work off Windows too.</summary>
        Friend Shared Function FindFile(ByVal path As String) As String
            If IO.Path.DirectorySeparatorChar = "/"c Then path = path.Replace("\"c, "/"c)
            If File.Exists(path) Then Return path
            Dim folder As String = IO.Path.GetDirectoryName(path)
            If folder = "" Then folder = "."
            If Not Directory.Exists(folder) Then Return Nothing
            For Each f As String In Directory.GetFiles(folder)
                If String.Equals(IO.Path.GetFileName(f), IO.Path.GetFileName(path), StringComparison.OrdinalIgnoreCase) Then Return f
            Next
            Return Nothing
        End Function

        ''' <summary>Reader of the mul file placed at an index entry's data, or Nothing when the
        ''' files are missing or the entry is empty (lookup -1).</summary>
        Friend Shared Function OpenEntry(ByVal idxName As String, ByVal mulName As String, ByVal index As Integer) As BinaryReader
            Dim idxPath As String = GetFilePath(idxName)
            Dim mulPath As String = GetFilePath(mulName)
            If idxPath Is Nothing OrElse mulPath Is Nothing OrElse index < 0 Then Return Nothing
            Dim lookup, length As Integer
            Using idx As New BinaryReader(File.OpenRead(idxPath))
                If (index + 1) * 12L > idx.BaseStream.Length Then Return Nothing
                idx.BaseStream.Seek(index * 12L, SeekOrigin.Begin)
                lookup = idx.ReadInt32()
                length = idx.ReadInt32()
            End Using
            If lookup < 0 OrElse length <= 0 Then Return Nothing
            Dim mul As New BinaryReader(File.OpenRead(mulPath))
            mul.BaseStream.Seek(lookup, SeekOrigin.Begin)
            Return mul
        End Function
    End Class

    Friend Module Pixels
        ''' <summary>Opaque ARGB of an RGB555 colour.</summary>
        Function ToArgb(ByVal c As Integer) As Integer
            Return &HFF000000 Or (((c >> 10) And &H1F) * 8) << 16 Or (((c >> 5) And &H1F) * 8) << 8 Or (c And &H1F) * 8
        End Function

        Function MakeBitmap(ByVal w As Integer, ByVal h As Integer, ByVal px() As Integer) As Bitmap
            Dim bmp As New Bitmap(w, h, PixelFormat.Format32bppArgb)
            Dim data As BitmapData = bmp.LockBits(New Rectangle(0, 0, w, h), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
            Marshal.Copy(px, 0, data.Scan0, px.Length)
            bmp.UnlockBits(data)
            Return bmp
        End Function
    End Module

    Public NotInheritable Class Art
        ''' <summary>The static art of an item (artidx entry &amp;H4000 + itemID), or Nothing when
        ''' there is none. Colour 0 is transparent.</summary>
        Public Shared Function GetStatic(ByVal itemID As Integer) As Bitmap
            Dim br As BinaryReader = Client.OpenEntry("artidx.mul", "art.mul", &H4000 + itemID)
            If br Is Nothing Then Return Nothing
            Using br
                br.ReadInt32()
                Dim w As Integer = br.ReadUInt16()
                Dim h As Integer = br.ReadUInt16()
                If w = 0 OrElse h = 0 Then Return Nothing
                Dim lineStart(h - 1) As Integer
                For y As Integer = 0 To h - 1
                    lineStart(y) = br.ReadUInt16()
                Next
                Dim dataStart As Long = br.BaseStream.Position
                Dim px(w * h - 1) As Integer
                For y As Integer = 0 To h - 1
                    br.BaseStream.Seek(dataStart + lineStart(y) * 2L, SeekOrigin.Begin)
                    Dim x As Integer = 0
                    Do
                        ' Each run is (xOffset from the previous run's end, runLength, colours).
                        Dim xOffset As Integer = br.ReadUInt16()
                        Dim run As Integer = br.ReadUInt16()
                        If xOffset = 0 AndAlso run = 0 Then Exit Do
                        x += xOffset
                        For k As Integer = 1 To run
                            Dim c As Integer = br.ReadUInt16()
                            If c <> 0 Then px(y * w + x) = ToArgb(c)
                            x += 1
                        Next
                    Loop
                Next
                Return MakeBitmap(w, h, px)
            End Using
        End Function
    End Class

    ''' <summary>One colour ramp of hues.mul (32 RGB555 colours).</summary>
    Public Class Hue
        Friend Colors() As Integer

        ''' <summary>Recolours the bitmap in place: each visible pixel takes the ramp colour at its
        ''' red level (0-31). With onlyGrayPixels only pixels with equal red, green and blue change.
        ''' A hue that was not found leaves the bitmap as it is.</summary>
        Public Sub ApplyTo(ByVal bmp As Bitmap, ByVal onlyGrayPixels As Boolean)
            If Colors Is Nothing OrElse bmp Is Nothing Then Return
            Dim data As BitmapData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadWrite, PixelFormat.Format32bppArgb)
            Dim px(bmp.Width * bmp.Height - 1) As Integer
            Marshal.Copy(data.Scan0, px, 0, px.Length)
            For i As Integer = 0 To px.Length - 1
                Dim c As Integer = px(i)
                Dim r As Integer = (c >> 19) And &H1F, g As Integer = (c >> 11) And &H1F, b As Integer = (c >> 3) And &H1F
                If (c >> 24) <> 0 AndAlso (Not onlyGrayPixels OrElse (r = g AndAlso g = b)) Then
                    px(i) = (c And &HFF000000) Or (ToArgb(Colors(r)) And &HFFFFFF)
                End If
            Next
            Marshal.Copy(px, 0, data.Scan0, px.Length)
            bmp.UnlockBits(data)
        End Sub
    End Class

    Public NotInheritable Class Hues
        ''' <summary>Hue number index (0-based) of hues.mul: 708-byte blocks of an Int32 header and
        ''' 8 records of 88 bytes. A missing file or index gives a hue that changes nothing.</summary>
        Public Shared Function GetHue(ByVal index As Integer) As Hue
            Dim result As New Hue()
            Dim path As String = Client.GetFilePath("hues.mul")
            If path Is Nothing OrElse index < 0 Then Return result
            Using br As New BinaryReader(File.OpenRead(path))
                Dim pos As Long = (index \ 8) * 708L + 4 + (index Mod 8) * 88
                If pos + 88 > br.BaseStream.Length Then Return result
                br.BaseStream.Seek(pos, SeekOrigin.Begin)
                result.Colors = New Integer(31) {}
                For i As Integer = 0 To 31
                    result.Colors(i) = br.ReadUInt16() And &H7FFF
                Next
            End Using
            Return result
        End Function
    End Class

    Public Class Frame
        Public ReadOnly Property Bitmap As Bitmap

        Friend Sub New(ByVal bmp As Bitmap)
            Bitmap = bmp
        End Sub
    End Class

    Public NotInheritable Class Animations
        ''' <summary>The frames of one body, action and direction (0-4) from anim.idx/anim.mul, or
        ''' Nothing when there are none. hue is a hue number (1-based, 0 = none; bit &amp;H8000 or
        ''' preserveHue tints only the gray pixels).</summary>
        Public Shared Function GetAnimation(ByVal body As Integer, ByVal action As Integer, ByVal direction As Integer, ByVal hue As Integer, ByVal preserveHue As Boolean) As Frame()
            Dim entry As Integer
            If body < 200 Then
                entry = body * 110
            ElseIf body < 400 Then
                entry = 22000 + (body - 200) * 65
            Else
                entry = 35000 + (body - 400) * 175
            End If
            Dim br As BinaryReader = Client.OpenEntry("anim.idx", "anim.mul", entry + action * 5 + direction)
            If br Is Nothing Then Return Nothing
            Dim tint As Hue = If((hue And &H3FFF) > 0, Hues.GetHue((hue And &H3FFF) - 1), Nothing)
            Using br
                Dim palette(255) As Integer
                For i As Integer = 0 To 255
                    palette(i) = ToArgb(br.ReadUInt16())
                Next
                ' Frame offsets count from the frameCount field.
                Dim start As Long = br.BaseStream.Position
                Dim offsets(br.ReadInt32() - 1) As Integer
                For i As Integer = 0 To offsets.Length - 1
                    offsets(i) = br.ReadInt32()
                Next
                Dim frames(offsets.Length - 1) As Frame
                For f As Integer = 0 To offsets.Length - 1
                    br.BaseStream.Seek(start + offsets(f), SeekOrigin.Begin)
                    Dim cx As Integer = br.ReadInt16(), cy As Integer = br.ReadInt16()
                    Dim w As Integer = Math.Max(1, CInt(br.ReadUInt16())), h As Integer = Math.Max(1, CInt(br.ReadUInt16()))
                    Dim px(w * h - 1) As Integer
                    Do
                        Dim head As Integer = br.ReadInt32()
                        If head = &H7FFF7FFF Then Exit Do
                        ' Run length, then signed 10-bit y and x from (centerX, centerY + height).
                        Dim y As Integer = (head >> 12) And &H3FF, x As Integer = (head >> 22) And &H3FF
                        If y >= &H200 Then y -= &H400
                        If x >= &H200 Then x -= &H400
                        x += cx
                        y += cy + h
                        For k As Integer = 1 To head And &HFFF
                            Dim p As Byte = br.ReadByte()
                            If x >= 0 AndAlso x < w AndAlso y >= 0 AndAlso y < h Then px(y * w + x) = palette(p)
                            x += 1
                        Next
                    Loop
                    frames(f) = New Frame(MakeBitmap(w, h, px))
                    If tint IsNot Nothing Then tint.ApplyTo(frames(f).Bitmap, preserveHue OrElse (hue And &H8000) <> 0)
                Next
                Return frames
            End Using
        End Function
    End Class

End Namespace
