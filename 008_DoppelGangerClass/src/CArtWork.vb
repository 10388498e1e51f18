''' <summary>
''' Loads the art index file into a fixed table of 16,384 slots and reports which slots are empty
''' (LookUp -1) and which are in use. The constructor fills the table, and both list functions then
''' scan it in index order, returning the indices as boxed integers.
''' </summary>
Public Class CArtWork
    Structure TIndex
        Dim LookUp As Integer
        Dim Length As Integer
        Dim Extra As Integer
    End Structure

    ''' <summary>
    ''' The upper bound &amp;H3FFF gives indices 0 to 16383, which matches the loop bounds used
    ''' throughout the class.
    ''' </summary>
    Public idxArtWork(&H3FFF) As TIndex
    Sub New()
        Dim i As Integer
        Dim xfileid As Integer = FreeFile()
        FileOpen(xfileid, CServer.PathUO & "\ArtIdx.mul", OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
        ' Seek positions are 1-based, so the +1 starts reading right after the first 196,608
        ' bytes, which is 16,384 records of 12 bytes each.
        Seek(xfileid, (1024 * 3 * 64) + 1)
        For i = 0 To &H3FFF
            Dim MyIndex As TIndex
            FileGet(xfileid, MyIndex)
            If MyIndex.LookUp <> -1 Then
                idxArtWork(i) = MyIndex
            Else
                MyIndex.LookUp = -1
                idxArtWork(i) = MyIndex
            End If
        Next
        FileClose(xfileid)
    End Sub

    Public Function GetFreeArt() As ArrayList
        Dim List As New ArrayList
        Dim i As Integer
        For i = 0 To &H3FFF
            If idxArtWork(i).LookUp = -1 Then
                List.Add(i)
            End If
        Next
        Return List
    End Function

    Public Function GetHandledArt() As ArrayList
        Dim List As New ArrayList
        Dim i As Integer
        For i = 0 To &H3FFF
            If idxArtWork(i).LookUp <> -1 Then
                List.Add(i)
            End If
        Next
        Return List
    End Function
End Class
