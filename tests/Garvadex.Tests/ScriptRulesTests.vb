Imports Garvadex.Scripts
Imports Garvadex.UltimaOnline

''' <summary>
''' The rules the console's jobs rest on: the script reader, defname lookup, the accounts reader.
''' </summary>
Public Class ScriptRulesTests
    Private Shared Function StartServer(Optional ByVal shard As String = "stubs/shard") As CServer
        Dim work As String = Repo.NewFolder()
        Directory.CreateDirectory(Path.Combine(work, "logs"))
        Environment.CurrentDirectory = work
        Dim client As New DirectoryInfo(Repo.Combine("stubs/client"))
        ' The repository's stubs/client folder is passed to WriteUoPath before the server is built
        ' and initialised.
        Call New CUltimaOnlineClient(client).WriteUoPath(client)
        ' Path.Combine returns shard unchanged when it is already absolute, so callers may pass a
        ' repository-relative name or a full folder.
        Dim server As New CServer(Repo.Combine(shard), "test")
        server.Init()
        Return server
    End Function

    <Fact>
    Public Sub ScriptSectionsEventsAndDefnames()
        Dim server As CServer = StartServer()
        Dim copper As CItemDef = CItemDef.GetItem("i_ingot_copper", server.World)
        ' The plural marker %s% stays in the raw name.
        Assert.Equal("Lingot%s% de cuivre", copper.Name)
        Dim create As CEvent = Assert.Single(copper.Events)
        Assert.Equal("@create", create.Name.ToLower)
        Assert.Contains(create.Lines, Function(l) l.ToLower = "color=color_o_copper")
        ' Lookup ignores case (the console asks for COLOR_O_COPPER), and an ITEMDEF defname is no
        ' DEFNAME value, so it gives an empty string.
        Assert.Equal("0602", server.GetDefnameValue("Color_O_Copper"))
        Assert.Equal("", server.GetDefnameValue("i_ingot_copper"))
        ' A template found by its defname and by its hex ID is the same object.
        Assert.Same(server.GetTemplate("tm_vendor_tailor"), server.GetTemplate("0c03"))
    End Sub

    <Fact>
    Public Sub TabsIndentedEventsIdChainsAndDeadBodyFields()
        Dim shard As String = Repo.NewFolder()
        For Each folder As String In {"scripts", "save", "accounts"}
            Directory.CreateDirectory(Path.Combine(shard, folder))
        Next
        For Each save As String In {"save/spherechars.scp", "save/sphereworld.scp", "accounts/sphereaccu.scp"}
            IO.File.Copy(Repo.Combine("stubs/shard/" & save), Path.Combine(shard, save))
        Next
        ' Three rules: an ID may name another item and is followed to its number, NAME may be
        ' separated by a tab, and an indented ON= still starts an event.
        IO.File.WriteAllLines(Path.Combine(shard, "scripts", "rules.scp"), {
            "[ITEMDEF i_named]", "ID=0eed",
            "[ITEMDEF i_chained]", "ID=i_named",
            "[CHARDEF c_rules]", "ID=01", "NAME" & vbTab & "Garde", "RESDISPDNID=0190",
            "  ON=@Create", "COLOR=0481", "[EOF]"})
        Dim server As CServer = StartServer(shard)
        Assert.Equal(&HEED, CInt(CItemDef.GetItem("i_chained", server.World).DispID))
        Dim guard As CChardef = CChardef.GetChar("c_rules", server.World)
        Assert.Equal("Garde", guard.Name)
        Assert.Equal("@Create", Assert.Single(guard.Events).Name)
        ' GetScript keeps the RESDISPDNID line, lower-cased.
        Assert.Contains("resdispdnid=0190", guard.GetScript())
    End Sub

    <Fact>
    Public Sub OreExportTakesAnIngotNamedInOneWord()
        Dim shard As String = Repo.NewFolder()
        My.Computer.FileSystem.CopyDirectory(Repo.Combine("stubs/shard"), shard)
        Dim sample As String = Path.Combine(shard, "scripts", "sample_items.scp")
        ' Bronze's ID chains to i_ingot_iron, and its one-word NAME must still give items ending
        ' in _bronze.
        IO.File.WriteAllText(sample, IO.File.ReadAllText(sample).Replace("[EOF]", "[ITEMDEF i_ingot_bronze]" & vbLf & "ID=i_ingot_iron" & vbLf & "NAME=Bronze" & vbLf & "TYPE=t_ingot" & vbLf & "TAG.Defense=110" & vbLf & vbLf & "[EOF]"))
        Dim server As CServer = StartServer(shard)
        ' Export is relative to the current directory, which StartServer set to its own new
        ' folder.
        Directory.CreateDirectory(Path.Combine("Export", "Export Items Ore"))
        server.ExportOreItems()
        Assert.Contains("[ItemDef i_platemail_chest_bronze]", IO.File.ReadAllText(Path.Combine("Export", "Export Items Ore", "Garvadex_item_misc_ore.scp")))
    End Sub

    <Fact>
    Public Sub WorldSaveWithoutEndMarkerKeepsItsLastContainedItem()
        Dim file As String = Path.Combine(Repo.NewFolder(), "sphereworld.scp")
        ' WI is the short form of WORLDITEM; the file has no [EOF], yet its last item must still
        ' be kept.
        IO.File.WriteAllLines(file, {"[WORLDITEM i_backpack]", "SERIAL=040000001", "[WI i_ingot_iron]", "SERIAL=040000002", "CONT=040000001"})
        Dim world As New CWorld(16, 16, Nothing)
        world.LoadSphereWorld(file)
        Assert.Equal(2, world.WorldItem.Count)
        ' CONT=040000001 is read as hex &H40000001.
        Assert.Equal(&H40000001, CInt(world.WorldItem(1).Cont))
    End Sub

    <Fact>
    Public Sub AccountsReaderClosesEachProfile()
        Dim file As String = Path.Combine(Repo.NewFolder(), "sphereaccu.scp")
        ' The header's // comment is dropped and its name lower-cased, quotes around the password
        ' are removed, PRIV=0C000 is hex, and the last profile, with no blank line after it, must
        ' still be closed.
        IO.File.WriteAllLines(file, {"[Admin] // comment", "PLEVEL=7", "PASSWORD=""secret""", "PRIV=0C000", "", "[joueur]", "PLEVEL=1"})
        Dim accounts As CAccount() = CAccountMgr.GetAccounts(file)
        Assert.Equal({"admin", "joueur"}, accounts.Select(Function(a) a.Account))
        Assert.Equal(7, CInt(accounts(0).Level))
        Assert.Equal("secret", accounts(0).Password)
        Assert.Equal(CAccount.AccountPriv.AllShow Or CAccount.AccountPriv.TempAccount, accounts(0).Priv)
        Assert.Equal(1, CInt(accounts(1).Level))
    End Sub
End Class
