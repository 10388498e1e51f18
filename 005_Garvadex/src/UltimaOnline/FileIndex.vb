Imports System.IO

Namespace UltimaOnline
    ''' <summary>
    ''' Holds a table of lookup/length/extra entries for one data file. It hands out a stream
    ''' positioned at an entry's data, read either from that file or from the shared Verdata patch
    ''' stream.
    ''' </summary>
    Public Class FileIndex
        Private m_Index As Entry3D()
        Private m_Stream As System.IO.Stream
        Public ReadOnly Property Index() As Entry3D()
            Get
                Return m_Index
            End Get
        End Property
        Public ReadOnly Property Stream() As System.IO.Stream
            Get
                Return m_Stream
            End Get
        End Property
        ''' <summary>
        ''' Returns Nothing, with length and extra set to 0, in three cases: an index out of range,
        ''' a negative lookup (an absent entry), or a missing data stream. Otherwise it returns the
        ''' length with its top bit cleared.
        ''' </summary>
        Public Function Seek(ByVal index As Integer, ByRef length As Integer, ByRef extra As Integer, ByRef patched As Boolean) As System.IO.Stream
            If index < 0 OrElse index >= m_Index.Length Then
                length = 0 : extra = 0
                patched = False
                Return Nothing
            End If
            Dim entry As Entry3D = m_Index(index)
            If entry.lookup < 0 Then
                length = 0 : extra = 0
                patched = False
                Return Nothing
            End If
            length = entry.length And &H7FFFFFFF
            extra = entry.extra
            ' The constructor sets the top bit on patched entries, so a stored length of
            ' &H80000010 is reported as 16 and read from Verdata.Stream.
            If (entry.length And &H80000000) <> 0 Then
                patched = True
                Verdata.Stream.Seek(entry.lookup, SeekOrigin.Begin)
                Return Verdata.Stream
            End If
            If m_Stream Is Nothing Then
                length = 0 : extra = 0
                patched = False
                Return Nothing
            End If
            patched = False
            m_Stream.Seek(entry.lookup, SeekOrigin.Begin)
            Return m_Stream
        End Function
        ''' <summary>
        ''' Reads up to length records from the idx file, then overlays the Verdata patches for this
        ''' file number. If either file path is not found, the entries keep their zero defaults and
        ''' m_Stream stays Nothing.
        ''' </summary>
        Public Sub New(ByVal idxFile As String, ByVal mulFile As String, ByVal length As Integer, ByVal file As Integer)
            m_Index = New Entry3D(length - 1) {}
            Dim i As Integer
            Dim idxPath As String = Client.GetFilePath(idxFile)
            Dim mulPath As String = Client.GetFilePath(mulFile)
            If idxPath IsNot Nothing AndAlso mulPath IsNot Nothing Then
                Using idx As New FileStream(idxPath, FileMode.Open, FileAccess.Read, FileShare.Read)
                    Dim indexReader As New BinaryReader(idx)
                    m_Stream = New FileStream(mulPath, FileMode.Open, FileAccess.Read, FileShare.Read)
                    ' Each record is three Int32 values, 12 bytes, so a 120-byte idx file gives 10
                    ' entries.
                    Dim count As Integer = CInt(idx.Length / 12)
                    i = 0
                    While i < count AndAlso i < length
                        m_Index(i).lookup = indexReader.ReadInt32()
                        m_Index(i).length = indexReader.ReadInt32()
                        m_Index(i).extra = indexReader.ReadInt32()
                        System.Threading.Interlocked.Increment(i)
                    End While
                    ' Entries past the end of the idx file get lookup -1, which Seek treats as
                    ' absent. When count is at least length, this loop does not run.
                    i = count
                    While i < length
                        m_Index(i).lookup = -1
                        m_Index(i).length = -1
                        m_Index(i).extra = -1
                        System.Threading.Interlocked.Increment(i)
                    End While
                End Using
            End If
            ' Patches are applied after the idx records, so they override them. This step runs
            ' even when the files were not found, and it ignores patch indices outside 0 to
            ' length-1.
            Dim patches As Entry5D() = Verdata.Patches
            i = 0
            While i < patches.Length
                Dim entry As Entry5D = patches(i)
                If entry.file = file AndAlso entry.index >= 0 AndAlso entry.index < length Then
                    m_Index(entry.index).lookup = entry.lookup
                    m_Index(entry.index).length = entry.length Or &H80000000
                    m_Index(entry.index).extra = entry.extra
                End If
                System.Threading.Interlocked.Increment(i)
            End While
        End Sub
    End Class
End Namespace
