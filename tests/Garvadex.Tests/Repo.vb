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

    ''' <summary>
    ''' Runs the console as the README starts it (stubs/console) in the work folder, commands on its
    ''' input; returns what it printed.
    ''' </summary>
    Public Function RunConsole(ByVal work As String, ByVal ParamArray commands() As String) As String
        Dim psi As New ProcessStartInfo("bash", """" & Combine("stubs/console") & """ """ & work & """")
        psi.UseShellExecute = False
        psi.RedirectStandardInput = True
        psi.RedirectStandardOutput = True
        Using p As Process = Process.Start(psi)
            For Each c As String In commands
                p.StandardInput.WriteLine(c)
            Next
            p.StandardInput.Close()
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
            Return output
        End Using
    End Function
End Module
