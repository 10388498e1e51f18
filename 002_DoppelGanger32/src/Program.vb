''' <summary>
''' Opens the client folder given on the command line, or else the registry's default client.
''' </summary>
Module Program
    <STAThread()>
    Sub Main(ByVal Args() As String)
        Dim Form As New frmUltimaOnlineClient
        Form.LoadClient(If(Args.Length > 0, Args(0), New Garvadex.UltimaOnline.CUltimaOnlineClient().Path.FullName))
        Application.Run(Form)
    End Sub
End Module
