Namespace UltimaOnline
    ' Custom Class For Reading Map
    Public Class CMap : Inherits CMulFile
        ''' <summary>
        ''' Used only with Len, which gives 3 (Int16 + Byte). 64 cells * 3 + Len(Integer) 4 = 196,
        ''' which is the size of one map block.
        ''' </summary>
        Private Structure MapTileSize
            Public TileID As Int16 ' 16
            Public Z As Byte ' 8
        End Structure
        ''' <summary>
        ''' Z is signed, so raw bytes above 127 stand for heights below zero.
        ''' </summary>
        Public Structure MapTile
            Public TileID As Int16 ' 16
            Public Z As SByte ' 8
        End Structure
        ''' <summary>
        ''' Works out the byte position of cell (x, y) in map0.mul. Blocks are ordered by column
        ''' (512 per column) and take 196 bytes each: a 4-byte header, then 64 cells of 3 bytes in
        ''' row order. For (25,20): block (3,2) gives 1538*196+4+1 = 301,453, the cell is
        ''' (20-16)*8+(25-24) = 33, and 33*3 = 99, so the position is 301,552.
        ''' </summary>
        Public Function mapCheck(ByRef x As Short, ByRef y As Short) As MapTile
            'Mapa 0 width = 768 'Mapa 1 width = 256
            'Mapa 0 Height = 512  'Mapa 0 height = 256
            Dim _CX, _CY As Short
            Dim CurBlock As Integer
            Dim CurCell As Integer
            ' Primero la x en bloques
            _CX = Int(x / 8)
            ' Ahora la y en bloques
            _CY = Int(y / 8)
            ' Me desplazo al bloque correspondiente
            CurBlock = _CX * 512 ' bloques maximos en Y
            CurBlock += _CY
            '*******************
            '****BLOCK 8x8px****
            '*******************
            CurBlock *= 196 'tamaño del block en bytes
            ' Skips the 4-byte header at the start of the block.
            CurBlock += 4 'le sumo el bloque anterior
            CurBlock += 1 'le sumo 1 por el padding
            ' Ahora a la CELDA, si, vamos a calcular la celda
            ' Empezamos ...
            CurCell = (y - _CY * 8) * 8 'Multiplicado por 8 porque cada celda mide 8*8
            CurCell += (x - _CX * 8) 'if the cordenate X>8 then CurCell +8 else CurCell= X-CX But X = X+(CX*8) --> CurCell= ((CX*8)+X)-CX;
            ' Voila hemos llegado a la celda buscada = CELDA 1 en 0, 0 = 0, 1 en 25,20 = 501
            CurCell *= 3
            CurBlock += CurCell
            Dim Result As MapTile
            Dim handle As Integer = FreeFile()
            FileOpen(handle, xFile.FullName, OpenMode.Binary)
            Seek(handle, CurBlock)
            FileGet(handle, Result.TileID)
            Dim Z As Short
            Dim RawZ As Byte
            FileGet(handle, RawZ)
            FileClose(handle)
            Z = RawZ
            ' Turns the unsigned byte into a signed height. For example, 200 becomes -56.
            If RawZ > 127 Then Z = -256 + RawZ
            Result.Z = Z
            Return Result
        End Function
        ''' <summary>
        ''' Returns the Z of the first static in the block whose tile ID is StaticID and which sits
        ''' exactly at (x, y). Return Nothing gives 0 for a Short, so an empty block, no match, and
        ''' a match at Z 0 all return 0.
        ''' </summary>
        Public Function staticGet(ByRef x As Integer, ByRef y As Integer, ByRef StaticID As Integer, ByRef SecteurItem As Boolean) As Short
            'Mapa 0 width = 768 'Mapa 1 width = 256
            'Mapa 0 Height = 512  'Mapa 0 height = 256
            Dim _CX, _CY As Integer
            Dim CurBlock As Integer
            Dim Z As Short = 0
            ' Primero la x en bloques
            _CX = x \ 8
            ' Ahora la y en bloques
            _CY = y \ 8
            ' Me desplazo al bloque correspondiente
            CurBlock = _CX * 512 ' bloques maximos en Y
            CurBlock += _CY
            '***********************
            '****BLOCK 12 Bytes****
            '*********************
            CurBlock *= 12 'tamaño del block en bytes
            ' Adds 1 for Seek's 1-based position. Each index record is 12 bytes: lookup, length,
            ' extra.
            CurBlock += 1 'le sumo 1 por el padding
            Dim IDXStatics As Integer
            Dim DataLookUp As Integer
            Dim DataSize As Integer
            If CurBlock < 0 Then Return Nothing
            IDXStatics = FreeFile()
            FileOpen(IDXStatics, xFile.Directory.FullName & "\" & "staidx0.mul", OpenMode.Binary)
            Seek(IDXStatics, CurBlock)
            FileGet(IDXStatics, DataLookUp)
            FileGet(IDXStatics, DataSize)
            FileClose(IDXStatics)
            'Si la LookUp es = -1 no hay datos
            If DataLookUp = -1 Then Return Nothing
            'Leemos los estaticos
            'Ahora a la CELDA, si, vamos a calcular la celda
            'Bueno la CELDA ya la tenemos....
            Dim MULStatic As Integer
            MULStatic = FreeFile()
            FileOpen(MULStatic, xFile.Directory.FullName & "\" & "statics0.mul", OpenMode.Binary)
            ' Adds 1 to turn the 0-based lookup into Seek's 1-based position.
            Seek(MULStatic, DataLookUp + 1)
            For I As Long = 0 To DataSize \ 7 - 1
                Dim TID As Short
                Dim _x As Byte
                Dim _y As Byte
                Dim _z As Byte
                Dim _hue As Short
                FileGet(MULStatic, TID)
                FileGet(MULStatic, _x)
                FileGet(MULStatic, _y)
                FileGet(MULStatic, _z)
                FileGet(MULStatic, _hue)
                ' The stored X and Y are offsets inside the block, so block*8 is added back to
                ' compare them with world coordinates.
                If (TID = StaticID) And (_x + (_CX * 8) = x) And (_y + (_CY * 8) = y) Then
                    ' Turns the raw byte into a signed height, the same way mapCheck does.
                    If _z > 127 Then Z = -256 + _z Else Z = _z
                    Exit For
                End If
            Next
            FileClose(MULStatic)
            Return Z
        End Function
        Public ReadOnly Property File As System.IO.FileInfo
            Get
                Return xFile
            End Get
        End Property
        ''' <summary>
        ''' Writes map0.mul, staidx0.mul and statics0.mul for NewSize into TargetPath. Blocks are
        ''' written in column order, x outer and y inner, which is the same order as the source
        ''' files.
        ''' </summary>
        Public Sub ExpandMap(NewSize As System.Drawing.Size, TargetPath As System.IO.DirectoryInfo)
            If Not TargetPath.Exists Then TargetPath.Create()
            Dim Escombros As Integer
            Dim Tamano As MapTileSize
            Dim Bloques As Integer = Len(Tamano)
            Escombros = 64 * Bloques
            Escombros += Len(Escombros)
            ' Old and new sizes in blocks. For example, a width of 6144 gives 768 block columns.
            Dim _bx As Integer = xWidth \ 8
            Dim _by As Integer = xHeight \ 8
            Dim _nx As Integer = NewSize.Width \ 8
            Dim _ny As Integer = NewSize.Height \ 8
            Dim fsR As System.IO.FileStream = New System.IO.FileStream(xFile.FullName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            ' Create truncates an existing target, so no old bytes remain past the new end.
            ' The same holds for the two statics targets.
            Dim fsW As System.IO.FileStream = New System.IO.FileStream(TargetPath.FullName & "\map0.mul", IO.FileMode.Create, IO.FileAccess.Write)
            Dim bw As System.IO.BinaryWriter = New System.IO.BinaryWriter(fsW)
            Dim br As System.IO.BinaryReader = New System.IO.BinaryReader(fsR)
            Dim Bloque() As Byte
            fsR.Position = 0
            'Mapa 0 width = 768
            'Mapa 0 Height = 512
            Dim cBloque As Integer = 0
            For x As Integer = 0 To _nx - 1
                For y As Integer = 0 To _ny - 1
                    ' Only blocks inside the old size are read from the source. The reader stays
                    ' in step because it takes exactly _by blocks from each old column, in order.
                    If x <= _bx - 1 AndAlso y <= _by - 1 Then 'Si esta en el rango anterior..lee el anterior..
                        Bloque = br.ReadBytes(196)
                    Else ' Si no escribe uno vacio
                        ReDim Bloque(195)
                        For i As Integer = 0 To UBound(Bloque)
                            ' Blocks outside the old size are filled with 196 bytes of &HF4.
                            Bloque(i) = &HF4
                        Next
                    End If
                    bw.Write(Bloque)
                    cBloque += 1
                Next
            Next
            fsW.Close()
            fsR.Close()
            'Vamos a ello con los statics..
            'Tendre que coger el mul y el idx y leer en ordenes secuencial.. por bloques bloque a bloque de 12 bytes...
            Dim fsSI As IO.FileStream = New System.IO.FileStream(File.Directory.FullName & "\staidx0.mul", IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Dim fsSR As IO.FileStream = New System.IO.FileStream(File.Directory.FullName & "\statics0.mul", IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Dim fsSW As IO.FileStream = New System.IO.FileStream(TargetPath.FullName & "\staidx0.mul", IO.FileMode.Create, IO.FileAccess.Write)
            Dim fsSW2 As IO.FileStream = New System.IO.FileStream(TargetPath.FullName & "\statics0.mul", IO.FileMode.Create, IO.FileAccess.Write)
            Dim bSW As System.IO.BinaryWriter = New System.IO.BinaryWriter(fsSW)
            Dim bSR As System.IO.BinaryReader = New System.IO.BinaryReader(fsSI)
            Dim bSW2 As System.IO.BinaryWriter = New System.IO.BinaryWriter(fsSW2)
            Dim bSR2 As System.IO.BinaryReader = New System.IO.BinaryReader(fsSR)
            Dim DATA0, DATA1, DATA2 As Integer
            fsSW.Position = 0
            fsSW2.Position = 0
            fsSI.Position = 0
            'DATA0 = Lookup
            'DATA1 = Size
            'DATA2 = Extra
            cBloque = 0
            Dim actualX, ActualY As Integer
            For x As Integer = 0 To _nx - 1
                For y As Integer = 0 To _ny - 1
                    actualX = (x * 8)
                    ActualY = (y * 8)
                    ' These are the values written for new blocks outside the old size: lookup -1,
                    ' length -1, extra 0.
                    DATA0 = -1
                    DATA1 = -1
                    DATA2 = 0
                    If x <= _bx - 1 AndAlso y <= _by - 1 Then
                        DATA0 = bSR.ReadInt32
                        DATA1 = bSR.ReadInt32
                        DATA2 = bSR.ReadInt32
                        ' Entries with no data are written to the new index with the values read
                        ' from the source.
                        If DATA0 = -1 OrElse DATA1 = 0 OrElse DATA1 = -1 Then ' Si el data 1 es cero (offset) o data 0= -1 Quiere decir que no hay datos en ese offset
                        Else
                            ' Es conveniente buscar los statics del Block a leer, ciertamente Ultima Online tiene un buen sistema de block, facilita mucho las cosas
                            'reading the statics of the Block, OMG seriously Ultima Online have a great DataStructure system
                            fsSR.Seek(DATA0, IO.SeekOrigin.Begin) ' Nos posicionamos en el inicio del Data0 dado por el IDX
                            Dim Current As Integer = 0
                            For p As Integer = 0 To DATA1 \ 7 - 1 ' Dividimos Data1:7 para obtener el numero de bloques a leer en el mul, DATA1 \ 7, siendo 7 el size de las estructuras leidas.. normalmente 12,7,4..|
                                If DATA0 + Current + 7 > fsSR.Length Then
                                    DATA1 = p
                                Else
                                    Dim ItemID As Int16 = bSR2.ReadInt16
                                    Dim StX As Byte = bSR2.ReadByte
                                    Dim StY As Byte = bSR2.ReadByte
                                    Dim StZ As SByte = bSR2.ReadSByte
                                    Dim StHue As Short = bSR2.ReadInt16()
                                    ' Tile IDs above 16383 are logged, then written as tile 0 with
                                    ' hue 0. This keeps the record count and the block length
                                    ' unchanged.
                                    If ItemID > 16383.5 Then
                                        Console.WriteLine("Error on TileID#" & Hex(ItemID) & " on block #" & DATA0 + Current & ", Position = (" & actualX + StX & ", " & ActualY + StY & "," & StZ & ")")
                                        ItemID = 0
                                        StHue = 0
                                    End If
                                    bSW2.Write(ItemID)
                                    bSW2.Write(StX)
                                    bSW2.Write(StY)
                                    bSW2.Write(StZ)
                                    bSW2.Write(StHue)
                                    Current += 7
                                End If
                            Next
                            ' The statics are packed anew, so the new index points where they were written.
                            DATA0 = CInt(fsSW2.Position) - Current
                            DATA1 = Current
                        End If
                    Else
                    End If
                    ' Exactly one 12-byte record is written for each new block, so the new
                    ' staidx0.mul holds _nx*_ny records.
                    bSW.Write(DATA0)
                    bSW.Write(DATA1)
                    bSW.Write(DATA2)
                    cBloque += 1
                Next
            Next
            fsSI.Close()
            fsSW.Close()
            fsSR.Close()
            fsSW2.Close()
        End Sub
        ''' <summary>
        ''' Map IDs 2, 3 and 4 have fixed sizes. For other IDs the size depends on the file length:
        ''' 768*512 blocks * 196 bytes = 77,070,336 bytes gives 6144 x 4096, and any other length
        ''' gives 7168 x 4096.
        ''' </summary>
        Public Sub New(MapFileMul As System.IO.FileInfo, _mapID As Integer)
            xMapID = _mapID
            xFile = MapFileMul
            Dim Tamano As MapTileSize
            Dim Escombros As Integer
            Select Case _mapID
                Case 2
                    xWidth = 2304
                    xHeight = 1600
                Case 3
                    xWidth = 2560
                    xHeight = 2048
                Case 4
                    xWidth = 1448
                    xHeight = 1448
                Case Else
                    Dim Bloques As Integer = Len(Tamano)
                    Escombros = 64 * Bloques
                    Escombros += Len(Escombros)
                    Dim _SizeX As Integer = 768
                    Dim _SizeY As Integer = 512
                    Dim cSize As Long = _SizeX * _SizeY * (Escombros)
                    If xFile.Length = cSize Then
                        xWidth = 768 * 8
                        xHeight = 512 * 8
                    Else
                        xWidth = 1024 * 7
                        xHeight = 512 * 8
                    End If
            End Select
        End Sub
        Public Colors(32767) As Int16
        Private xFile As System.IO.FileInfo
        Private xHeight As Integer
        Private xWidth As Integer
        Private xMapID As Integer
    End Class
End Namespace
