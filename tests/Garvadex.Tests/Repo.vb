''' <summary>
''' Where the tests find the project's files and a fresh working folder.
''' </summary>
Public Module Repo
    Public ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../.."))

    Public Function Combine(ByVal relative As String) As String
        Return Path.Combine(Root, relative)
    End Function

    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "garvadex-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function
End Module
