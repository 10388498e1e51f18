' Abstract base that keeps a client object and exposes that client's directory as Path. When
' called without an argument, it creates its own client.
Namespace UltimaOnline
Public MustInherit Class CMulFile
    Private xUoClient As CUltimaOnlineClient

    Public Sub New()
        xUoClient = New CUltimaOnlineClient
    End Sub

    Public Sub New(ByVal UoClient As CUltimaOnlineClient)
        xUoClient = UoClient
    End Sub

    Public ReadOnly Property Path() As IO.DirectoryInfo
        Get
            Return xUoClient.Path
        End Get
    End Property
End Class

End Namespace
