''' <summary>
''' Main does nothing except construct a CServer with a fixed name.
''' </summary>
Module Module1

    Sub Main()
        Dim X As New CServer("Garvadex 2")
    End Sub

End Module
