''' <summary>
''' Mirrors verdata.mul as a 4-byte entry count followed by fixed records. New reads all of them
''' into VerdataData, GetHandledArt picks out the art entries, and Save writes the array back over
''' the records after the count. If the file is missing, VerdataData stays empty and EntriesCount
''' stays 0.
''' </summary>
Public Class CVerdata

#Region "Structures"

    ''' <summary>
    ''' The five Integers are read and written in declared order, so each record takes 20 bytes.
    ''' </summary>
    Public Structure TVerdataInfo
        Public FileID As Integer
        Public Block As Integer
        Public Position As Integer
        Public Size As Integer
        Public Various As Integer
    End Structure

#End Region

#Region "Variables"

    Public VerdataData() As TVerdataInfo = {}

#End Region

#Region "Properties"

    Dim xEntriesCount As Integer
    Public ReadOnly Property EntriesCount() As Integer
        Get
            Return xEntriesCount
        End Get
    End Property

#End Region

#Region "Functions"

    Public Function GetHandledArt() As ArrayList

        Dim tmpArtIdxs As New ArrayList

        Dim tmpData As TVerdataInfo
        For Each tmpData In VerdataData
            ' The returned index is Block minus &H4000; for example, Block &H4010 gives 16.
            If tmpData.FileID = 4 Then
                tmpArtIdxs.Add(tmpData.Block - &H4000)
            End If
        Next

        Return tmpArtIdxs

    End Function
#End Region

#Region "Methods"

    Public Sub Save()

        If System.IO.File.Exists(CServer.PathUO & "\verdata.mul") = False Then Exit Sub

        Dim FileHandle As Integer = FreeFile()
        FileOpen(FileHandle, CServer.PathUO & "\verdata.mul", OpenMode.Binary)
        ' Reading the count moves the position past the 4-byte header, so the records are written
        ' right after it.
        FileGet(FileHandle, xEntriesCount)

        Dim index As Integer
        Dim tmpData As TVerdataInfo
        ' 0 To xEntriesCount - 1 runs count times, so VerdataData must hold at least count
        ' entries.
        For index = 0 To xEntriesCount - 1
            tmpData = VerdataData(index)
            FilePut(FileHandle, tmpData)
        Next
        FileClose(FileHandle)

    End Sub

#End Region

#Region "Constructors"

    Sub New()

        If System.IO.File.Exists(CServer.PathUO & "\verdata.mul") = False Then
            sConsole.DEBUG_ERR("Verdata not found!")
            Exit Sub
        End If

        Dim FileHandle As Integer = FreeFile()
        FileOpen(FileHandle, CServer.PathUO & "\verdata.mul", OpenMode.Binary)
        FileGet(FileHandle, xEntriesCount)

        Dim index As Integer
        For index = 0 To xEntriesCount - 1
            Dim tmpData As New TVerdataInfo
            FileGet(FileHandle, tmpData)

            ' The array grows by one slot per record and the new record goes into the last index.
            ReDim Preserve VerdataData(VerdataData.Length)
            VerdataData(UBound(VerdataData)) = tmpData
        Next
        FileClose(FileHandle)


    End Sub

#End Region

End Class
