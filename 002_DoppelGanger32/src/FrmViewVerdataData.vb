''' <summary>
''' Shows a verdata entry's bytes decoded as UTF-32 text, and labels the byte count with the decoded
''' character count in parentheses.
''' </summary>
Public Class FrmViewVerdataData
    Sub New(ByVal Entry As Garvadex.UltimaOnline.CVerdataEntry, ByVal UoClient As Garvadex.UltimaOnline.CUltimaOnlineClient)
        ' Bu arayz tasarmc iin gerekli olan arama .
        InitializeComponent()

        Dim l_Buffer() As Byte = Entry.GetData

        TextBox1.Text = System.Text.UTF32Encoding.UTF32.GetString(l_Buffer, 0, l_Buffer.Length)
        lblLenght.Text = l_Buffer.Length & " (" & TextBox1.Text.Length & ")"

    End Sub

End Class
