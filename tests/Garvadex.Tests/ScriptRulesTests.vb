Imports Garvadex.Scripts
Imports Garvadex.UltimaOnline

''' <summary>
''' The rules the console's jobs rest on: the script reader, defname lookup, the accounts reader.
''' </summary>
Public Class ScriptRulesTests
    Private Shared Function StartServer() As CServer
        Dim work As String = Repo.NewFolder()
        Directory.CreateDirectory(Path.Combine(work, "logs"))
        Environment.CurrentDirectory = work
        Dim client As New DirectoryInfo(Repo.Combine("stubs/client"))
        Call New CUltimaOnlineClient(client).WriteUoPath(client)
        Dim server As New CServer(Repo.Combine("stubs/shard"), "test")
        server.Init()
        Return server
    End Function

    <Fact>
    Public Sub ScriptSectionsEventsAndDefnames()
        Dim server As CServer = StartServer()
        Dim copper As CItemDef = CItemDef.GetItem("i_ingot_copper", server.World)
        Assert.Equal("Lingot%s% de cuivre", copper.Name)
        Dim create As CEvent = Assert.Single(copper.Events)
        Assert.Equal("@create", create.Name.ToLower)
        Assert.Contains(create.Lines, Function(l) l.ToLower = "color=color_o_copper")
        Assert.Equal("0602", server.GetDefnameValue("Color_O_Copper"))
        Assert.Equal("", server.GetDefnameValue("i_ingot_copper"))
        Assert.Same(server.GetTemplate("tm_vendor_tailor"), server.GetTemplate("0c03"))
    End Sub

    <Fact>
    Public Sub AccountsReaderClosesEachProfile()
        Dim file As String = Path.Combine(Repo.NewFolder(), "sphereaccu.scp")
        IO.File.WriteAllLines(file, {"[Admin] // comment", "PLEVEL=7", "PASSWORD=""secret""", "", "[joueur]", "PLEVEL=1"})
        Dim accounts As CAccount() = CAccountMgr.GetAccounts(file)
        Assert.Equal({"admin", "joueur"}, accounts.Select(Function(a) a.Account))
        Assert.Equal(7, CInt(accounts(0).Level))
        Assert.Equal("secret", accounts(0).Password)
        Assert.Equal(1, CInt(accounts(1).Level))
    End Sub
End Class
