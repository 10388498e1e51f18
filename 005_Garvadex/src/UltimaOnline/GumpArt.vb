' Reads gumpidx.mul into 65535 entries, each holding a lookup, a length and an extra value, the
' first time GumpEntries is accessed, and lists the slots whose lookup is -1. CGumpArtEntry holds
' one 12-byte record and splits Extra into a width in its upper 16 bits and a height in its lower
' 16 bits.
Namespace UltimaOnline
    Public Class CGumpArt
        Private xUoClient As CUltimaOnlineClient
        ''' <summary>
        ''' Nothing until the first GumpEntries access, which calls LoadIndex.
        ''' </summary>
        Private xGumpEntries() As CGumpArtEntry = Nothing
        Public ReadOnly Property GumpEntries() As CGumpArtEntry()
            Get
                If xGumpEntries Is Nothing Then LoadIndex()
                Return xGumpEntries
            End Get
        End Property
        ''' <summary>
        ''' Slot numbers are positions in GumpEntries, so the list holds the IDs whose lookup is
        ''' exactly -1, in ascending order; other negative lookups are not counted.
        ''' </summary>
        Public Function GetFreeGumpIDSlot() As List(Of Integer)
            Dim FreeGumpID As New List(Of Integer)
            Dim CurSlot As Integer = 0
            For Each Entry As CGumpArtEntry In GumpEntries
                If Entry.LookUp = -1 Then _
                   FreeGumpID.Add(CurSlot)
                CurSlot += 1
            Next
            Return FreeGumpID
        End Function
        Private Sub LoadIndex()
            Dim fs As New IO.FileStream(xUoClient.Path.FullName & "\gumpidx.mul", System.IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
            Dim br As New System.IO.BinaryReader(fs)
            Try
            ' Covers IDs 0 to 65534 at 12 bytes each, so the file must hold at least 786420 bytes
            ' or ReadInt32 throws. The Finally still closes the stream in that case.
            ReDim xGumpEntries(65534)
            Dim Entry As CGumpArtEntry
            For i As Integer = 0 To 65534
                Entry = New CGumpArtEntry
                Entry.LookUp = br.ReadInt32
                Entry.Length = br.ReadInt32
                Entry.Extra = br.ReadInt32
                xGumpEntries(i) = Entry
            Next
            Finally
                fs.Close()
            End Try
        End Sub
        Public Sub New(ByVal UltimaOnlineClient As CUltimaOnlineClient)
            xUoClient = UltimaOnlineClient
        End Sub
    End Class

    Public Class CGumpArtEntry
        Private xLookUp As Integer = 0
        Public Property LookUp() As Integer
            Get
                Return xLookUp
            End Get
            Set(ByVal value As Integer)
                xLookUp = value
            End Set
        End Property
        Private xLength As Integer
        Public Property Length() As Integer
            Get
                Return xLength
            End Get
            Set(ByVal value As Integer)
                xLength = value
            End Set
        End Property
        Private xExtra As Integer = 0
        Public Property Extra() As Integer
            Get
                Return xExtra
            End Get
            Set(ByVal value As Integer)
                xExtra = value
            End Set
        End Property
        Public ReadOnly Property Width() As Short
            Get
                ' Integer division by 65536 moves the upper 16 bits down. For example, Extra =
                ' &H00280014 gives Width 40 and Height 20.
                Return (xExtra \ 65536 And 65535)
            End Get
        End Property
        Public ReadOnly Property Height() As Short
            Get
                Return (xExtra And 65535)
            End Get
        End Property
    End Class
End Namespace
