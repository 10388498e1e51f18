Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports MySql.Data.MySqlClient

''' <summary>
''' The console as the README starts it (stubs/console) on the sample shard, commands on its input.
''' </summary>
Public Class ConsoleTests
    ''' <summary>
    ''' Each test runs the console in its own new folder, so it sees only its own exports and saves.
    ''' </summary>
    Private ReadOnly Work As String = Repo.NewFolder()

    Private Function Run(ByVal ParamArray commands() As String) As String
        ' RunConsole writes each command on its own line, closes the input, returns all printed
        ' output and fails the test unless the process exits with code 0.
        Return Repo.RunConsole(Work, commands)
    End Function

    Private Function Export(ByVal name As String) As String
        ' Exports land under Export in the work folder; name may carry a subfolder, as Export
        ' Items Ore/ does.
        Return File.ReadAllText(Path.Combine(Work, "Export", name))
    End Function

    <Fact>
    Public Sub StartLoadsScriptsAccountsAndSaves()
        ' The skillmenu count is matched but not captured, so groups 1 to 8 are items, chars,
        ' function, defname, area, template, worlditem and worldchar, each of which must be above
        ' zero.
        Dim m As Match = Regex.Match(Run("quit"), "Startup complete\. items=(\d+), chars=(\d+), function=(\d+), defname=(\d+), area=(\d+), skillmenu=\d+, template=(\d+), worlditem=(\d+), worldchar=(\d+)")
        Assert.True(m.Success)
        For i As Integer = 1 To 8
            Assert.True(CInt(m.Groups(i).Value) > 0, "count " & i)
        Next
    End Sub

    <Fact>
    Public Sub HelpFunctionsAndUnknownCommand()
        ' Together the output must show the command list, the functions f_hello and f_give_ingots,
        ' and Invalid Command for the unknown word.
        Dim output As String = Run("?", "s", "nonsense", "exit")
        Assert.Contains("Available Commands:", output)
        Assert.Contains("f_hello", output)
        Assert.Contains("f_give_ingots", output)
        Assert.Contains("Invalid Command.", output)
    End Sub

    <Fact>
    Public Sub GetDefnameValue()
        ' A known DEFNAME prints its value in quotes; an unknown one prints a Cannot find message
        ' and the run still exits with 0.
        Dim output As String = Run("getdefnameval COLOR_O_COPPER", "getdefnameval nothing_here", "x")
        Assert.Contains("value -> '0602'", output)
        Assert.Contains("Cannot find DEFNAME 'nothing_here'", output)
    End Sub

    <Fact>
    Public Sub AxisExportsCategories()
        Run("axis", "x")
        Dim axis As String = Export("AxisCats.scp")
        Assert.Contains("[ITEMDEF 01415]" & vbCrLf & "NAME=Plastron de plaques" & vbCrLf & "DEFNAME=i_platemail_chest" & vbCrLf & "CATEGORY=Armures", axis)
        Assert.Contains("DUPEITEM=01415", axis)
        Assert.Contains("[CHARDEF c_guard]", axis)
    End Sub

    <Fact>
    Public Sub OreAndLeatherItems()
        Run("#", "x")
        Dim ore As String = Export("Export Items Ore/Garvadex_item_misc_ore.scp")
        Assert.Contains("[ItemDef i_platemail_chest_copper]" & vbCrLf & "Name=Plastron de plaques de cuivre", ore)
        Assert.Contains("Armor=48", ore)
        Assert.Contains("Armor=60", ore)
        Assert.Contains("Resources=14 i_ingot_copper" & vbCrLf & "Skillmake=Blacksmithing 78.0", ore)
        ' Iron gets no generated variant, so no ItemDef name ends in _iron.
        Assert.DoesNotContain("_iron]", ore)
        Dim leather As String = Export("Export Items Ore/Garvadex_item_misc_cuir.scp")
        Assert.Matches("(?s)\[ItemDef i_leather_tunic_daim\].*Armor=18.*Color=color_cuir_daim.*\[ItemDef i_leather_tunic_loup\].*Armor=21.*Color=color_cuir_loup", leather)
    End Sub

    <Fact>
    Public Sub ResourcesReportUnderE()
        Assert.DoesNotContain("Invalid Command.", Run("e", "x"))
        ' Skill 80.0 shows as Forgeron 80.0 and the resource as 20 Lingots de fer, each followed
        ' by an HTML line break.
        Assert.Matches("(?s)Plastron de plaques.*20 Lingots de fer<br />.*Forgeron 80\.0<br />", Export("Resources.html"))
    End Sub

    <Fact>
    Public Sub TemplateReportNamesUnresolvedLines()
        Dim output As String = Run("t", "x")
        Assert.Contains("GetItem(i_hammer_smith) DEFNAME='' in tm_vendor_smith", output)
        Assert.Contains("GetItem(i_gold_rare) in tm_vendor_smith", output)
        Assert.Contains("GetItem(i_robe_fancy) DEFNAME='' in tm_vendor_tailor", output)
        ' Lines that resolve, such as i_ingot_iron, are not reported.
        Assert.DoesNotContain("i_ingot_iron)", output)
    End Sub

    <Fact>
    Public Sub CraftMenusOnMySQL()
        Run("m", "x")
        Dim db As New Garvadex.CBaseClass
        db.CnMySQL.Open()
        Dim cmd As New MySqlCommand("SELECT c.skill, s.name, i.itemdefname, i.skillvalue FROM craft_items i JOIN craft_subcategory s ON s.id = i.craft_subcategory JOIN craft_categories c ON c.id = s.catid WHERE i.itemdefname = 'i_platemail_chest'", db.CnMySQL)
        Using r As MySqlDataReader = cmd.ExecuteReader()
            Assert.True(r.Read())
            ' skillvalue is stored as ten times the skill, so 80.0 is 800; the join links item,
            ' subcategory and category through their ids.
            Assert.Equal({"blacksmithing", "Armures de plaques", "i_platemail_chest", "800"}, {r(0), r(1), r(2), r(3).ToString})
        End Using
        db.CnMySQL.Close()
        Assert.Matches("(?s)\[Dialog d_blacksmithing\].*dtext 50 50 1152 Armures.*\[Dialog d_blacksmithing_1\]", Export("Garvadex_sys_crafting_blacksmithing.scp"))
    End Sub

    <Fact>
    Public Sub CharactersReportOnSqlServer()
        Run("c", "x")
        Dim db As New Garvadex.CBaseClass
        db.CnGarvadex.Open()
        ' Ordered by skill value, the first row is the highest skill: Miratix on account admin
        ' with 800 and the tag Humain.
        Dim cmd As New SqlCommand("SELECT c.Name, c.Account, s.SkillValue, t.TagValue FROM WorldChar c JOIN WorldCharSkill s ON s.UID = c.UID JOIN WorldTag t ON t.UID = c.UID ORDER BY s.SkillValue DESC", db.CnGarvadex)
        Using r As SqlDataReader = cmd.ExecuteReader()
            Assert.True(r.Read())
            Assert.Equal({"Miratix", "admin", "800", "Humain"}, {r(0), r(1), r(2).ToString, r(3)})
        End Using
        cmd.CommandText = "SELECT COUNT(*) FROM WorldSkill"
        ' WorldSkill must also have rows.
        Assert.True(CInt(cmd.ExecuteScalar()) > 0)
        db.CnGarvadex.Close()
    End Sub
End Class
