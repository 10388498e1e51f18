''' <summary>
''' Opens verdata.mul once, on first use of the class, through Client.GetFilePath. It reads the
''' patch table into Entry5D records and keeps the read-only stream open. When the file is not
''' found, Patches holds a single zeroed entry and Stream is Stream.Null.
''' </summary>
Public Class Verdata
    Private Shared m_Patches() As Entry5D
    Private Shared m_Stream As System.IO.Stream

    Public Shared ReadOnly Property Stream() As System.IO.Stream
        Get
            Return m_Stream
        End Get
    End Property

    Public Shared ReadOnly Property Patches() As Entry5D()
        Get
            Return m_Patches
        End Get
    End Property

    Shared Sub New()
        Dim path As String = Client.GetFilePath("verdata.mul")
        If path Is Nothing Then
            m_Patches = New Entry5D(0) {}
            m_Stream = System.IO.Stream.Null
        Else
            m_Stream = New System.IO.FileStream(path, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
            Dim bin As New System.IO.BinaryReader(m_Stream)
            ' The leading Int32 is the record count, and each record is read as five Int32 values
            ' in field order. A count of zero gives an empty array.
            m_Patches = New Entry5D(bin.ReadInt32() - 1) {}
            Dim i As Integer = 0
            While i < m_Patches.Length
                m_Patches(i).file = bin.ReadInt32()
                m_Patches(i).index = bin.ReadInt32()
                m_Patches(i).lookup = bin.ReadInt32()
                m_Patches(i).length = bin.ReadInt32()
                m_Patches(i).extra = bin.ReadInt32()
                ' Here Interlocked.Increment simply adds one to the local loop counter.
                System.Threading.Interlocked.Increment(i)
            End While
        End If
    End Sub
End Class

''' <summary>
''' Holds the same three fields, in the same order, as CArtWork's TIndex.
''' </summary>
Public Structure Entry3D
    Public lookup As Integer
    Public length As Integer
    Public extra As Integer
End Structure

Public Structure Entry5D
    Public file As Integer
    Public index As Integer
    Public lookup As Integer
    Public length As Integer
    Public extra As Integer
End Structure
