' Loads the art index from artidx.mul in the client's folder into idxArtWork, one TIndex per item
' ID. It then reports which IDs are free (LookUp -1) or in use. The constructor fills the whole
' array, and both queries rely on that.
Imports System.IO
Namespace UltimaOnline
Public Class CArtWork

    Public idxArtWork(16383) As TIndex


    Sub New(ByVal UltimaOnlineClient As CUltimaOnlineClient)

        Dim idxBin As Integer = FreeFile()
        FileOpen(idxBin, UltimaOnlineClient.Path.FullName & "\artidx.mul", OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
        ' Binary-mode Seek counts from 1, so reading starts at byte &H30000.
        Seek(idxBin, &H30001)

        Dim i As Integer = 0
        Dim Index As New TIndex
        Do
            FileGet(idxBin, Index)
            If Index.LookUp <> -1 Then
                idxArtWork(i) = Index
            Else
                Index.LookUp = -1
                idxArtWork(i) = Index
            End If
            i += 1
        Loop Until i > 16383
        FileClose(idxBin)
    End Sub

    Function GetFreeItemIDSlot() As List(Of Integer)
        Dim idxFree As New List(Of Integer)
        For i = 0 To 16383
            If idxArtWork(i).LookUp = -1 Then
                idxFree.Add(i)
            End If
        Next
        Return idxFree
    End Function

    Function GetHandledItemID() As List(Of Integer)
        Dim idxHandled As New List(Of Integer)
        For i = 0 To 16383
            If idxArtWork(i).LookUp <> -1 Then
                idxHandled.Add(i)
            End If
        Next
        Return idxHandled
    End Function

End Class
End Namespace
