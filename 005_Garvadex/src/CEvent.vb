''' <summary>
''' Named event that holds its own list of text lines; Lines starts empty and callers fill it.
''' </summary>
Public Class CEvent
    Protected xName As String

    Public Property Name() As String
        Get
            Return xName
        End Get
        Set(ByVal value As String)
            xName = value
        End Set
    End Property

    Public Lines As List(Of String) = New List(Of String)
End Class
