' Reads a binary index file from the client folder into the Index array. A derived class names the
' index and data files through IdxFile and MulFile. The index is read record by record when the
' object is constructed, so Index is filled before any derived constructor runs.
Namespace UltimaOnline
    Public MustInherit Class CIndexFile
        Protected xUltimaOnlineClient As CUltimaOnlineClient
        Public MustOverride ReadOnly Property MulFile As String
        Public MustOverride ReadOnly Property IdxFile As String
        ''' <summary>
        ''' Starts as an empty array rather than Nothing, so UBound returns -1 and the first grow in
        ''' ReadIdx makes slot 0. An empty index file leaves it empty.
        ''' </summary>
        Private xIndex() As TIndex = New TIndex() {}
        Public ReadOnly Property Index As TIndex()
            Get
                Return xIndex
            End Get
        End Property
        Public Sub New(UltimaOnlineClient As CUltimaOnlineClient)
            xUltimaOnlineClient = UltimaOnlineClient
            ' This runs inside the base constructor, before a derived constructor body. A derived
            ' IdxFile must therefore not depend on derived fields; CSkillFile returns constants.
            ReadIdx()
        End Sub
        Protected Sub ReadIdx()
            Dim FileIndex As Integer
            Dim TempIndex As New TIndex
            FileIndex = FreeFile()
            FileOpen(FileIndex, xUltimaOnlineClient.Path.FullName & "\" & IdxFile, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
            ' Each FileGet reads one record at the current position, so records land in Index in
            ' file order.
            While (Not EOF(FileIndex))
                FileGet(FileIndex, TempIndex)
                ' The array grows by one slot for every record, so reading n records copies the
                ' array n times.
                ReDim Preserve xIndex(UBound(xIndex) + 1)
                xIndex(UBound(xIndex)) = TempIndex
            End While
            FileClose(FileIndex)
        End Sub
        Private Sub PreloadData()
            Dim FileIndex As Integer
            Dim Data() As Byte
            Dim CurIndex As TIndex
            FileIndex = FreeFile()
            FileOpen(FileIndex, xUltimaOnlineClient.Path.FullName & "\" & MulFile, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
            For Each CurIndex In Index
                If CurIndex.LookUp < 0 Then
                    Data = New Byte() {}
                Else
                    ReDim Data(CurIndex.Length - 1)
                    Seek(FileIndex, CurIndex.LookUp + 1)
                    FileGet(FileIndex, Data)
                End If
                ReDim Preserve xData(If(xData Is Nothing, 0, xData.Length))
                xData(UBound(xData)) = Data
            Next
            FileClose(FileIndex)
        End Sub
        Public Function GetIndexData(Index As Integer) As Byte()
            Return xData(Index)
        End Function
        Protected xData()() As Byte
    End Class
End Namespace
