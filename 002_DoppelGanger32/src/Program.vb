''' <summary>
''' Opens the client folder given on the command line, or else the registry's default client.
''' </summary>
Module Program
    <STAThread()>
    Sub Main(ByVal Args() As String)
        Dim Form As New frmUltimaOnlineClient
        Dim Client As New Garvadex.UltimaOnline.CUltimaOnlineClient()
        ' With no folder given and no client in the registry the list stays empty.
        If Args.Length > 0 Then
            Form.LoadClient(Args(0))
        ElseIf Client.Path IsNot Nothing Then
            Form.LoadClient(Client.Path.FullName)
        End If
        Application.Run(Form)
    End Sub
End Module
