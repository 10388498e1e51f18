' Loads every script file under the Import folder, cleans it, loads the world save and rewrites
' statics, then runs a console loop whose commands export what was loaded. ScpFiles is the shared
' store: LoadFiles fills it, scpGarbageCollector tidies it, and GetDefnameValue, the count
' properties and both exporters read from it. ExportOreItems clones each iron-based wearable once
' per ingot type, scaling skill, armor and damage by that ingot's Defense tag, and writes all
' clones to one script. ExportBaseItems writes wearable definitions, item images and an HTML
' table, then copies the NPC scripts. The "i" command fills the four file caches, which
' InitVerdataExport needs before it moves artwork entries and saves the files.
Imports System.IO
Imports System.Drawing
Imports Microsoft.Win32
Imports Ultima
Public Class CServer
    Inherits CScriptObj

    ''' <summary>
    ''' Every loaded CScriptFile, in load order. Lookups and exports walk this list from the start,
    ''' so an earlier file wins when names collide.
    ''' </summary>
    Public ScpFiles As New ArrayList
    ''' <summary>
    ''' Rebuilt on each ExportOreItems call. It holds the generated per-ingot clones until they are
    ''' written out.
    ''' </summary>
    Public NewItems As New ArrayList
    Public World As New CWorld(6144, 4096)
    ''' <summary>
    ''' The four cache fields stay Nothing until the "i" console command creates them.
    ''' InitVerdataExport dereferences them, so it must only run after they are set.
    ''' </summary>
    Public cache_Artwork As CArtWork
    Public cache_Verdata As CVerdata
    Public cache_Tiledata As CTileDataInfo
    Public cache_RacarCol As CRadarCol
    ''' <summary>
    ''' Working lists for ExportOreItems. They are cleared at the start of each run, so they only
    ''' hold the results of the latest export.
    ''' </summary>
    Public ItemsOre As New ArrayList
    Public ItemsWear As New ArrayList

    Private Shared xPathUO As String
    Private xServer As String


    Public Shared ReadOnly Property PathUO() As String
        Get
            ' The lookup result is kept in the shared field, so the registry is read once per
            ' process. If the lookup yields an empty string, VB's "" comparison also matches
            ' Nothing, and the lookup is retried on the next access.
            If xPathUO = "" Then xPathUO = GetUODir()
            Return xPathUO
        End Get
    End Property


    ''' <summary>
    ''' Reads the client's registered executable path and returns its folder, falling back to a
    ''' fixed default path.
    ''' </summary>
    Public Shared Function GetUODir() As String
        Dim regKey As RegistryKey
        Dim xString As String

        ' The key is opened read-only. The default, in the same form as StartExePath, applies when
        ' the key or the value is absent.
        regKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Origin Worlds Online\Ultima Online\1.0", False)
        xString = "C:\Ultima Online 2d\uo.exe"
        If regKey IsNot Nothing Then xString = CStr(regKey.GetValue("StartExePath", xString))
        If xString <> "" Then xString = Left(xString, Len(xString) - 7)

        Return xString
    End Function

    Public Property Server() As String
        Get
            Return xServer
        End Get
        Set(ByVal Value As String)
            xServer = Value
        End Set
    End Property


    ''' <summary>
    ''' The match ignores case because both sides are upper-cased. The first definition in ScpFiles
    ''' order wins. With no match the function falls through and returns Nothing.
    ''' </summary>
    Public Function GetDefnameValue(ByVal Name As String) As String
        Name = Name.ToUpper

        For Each xScpFile As CScriptFile In ScpFiles
            For Each xDefName As CDefname In xScpFile.DefName
                If xDefName.Name.ToUpper = Name Then
                    Return xDefName.Value
                End If
            Next
        Next
    End Function

#Region "Init"
    ''' <summary>
    ''' The steps depend on each other. Display IDs are built from the cleaned scripts, and statics
    ''' are replaced after the world save is loaded. The constructor then blocks in Listen and only
    ''' leaves through Environment.Exit, an exception or the end of console input.
    ''' </summary>
    Public Sub New(ByVal ServerName As String)
        MyBase.New()

        sConsole.WriteLine("Sphere Version " + System.AppDomain.CurrentDomain.GetAssemblies(1).GetName.Version.ToString + " [WIN32] by www.garvadex.example")
        sConsole.WriteLine("Started at " & DateTime.Now.ToString)
        sConsole.PassLine()
        xServer = ServerName

        Dim Directory As New DirectoryInfo(Environment.CurrentDirectory + "\Import")

        LoadFiles(Directory)

        scpGarbageCollector()

        CItemDef.InitItemsDispID(ScpFiles)

        sConsole.PassLine()

        World.LoadSphereWorld(Environment.CurrentDirectory + "\Save\sphereworld.scp")
        ReplaceStatics()

        sConsole.PassLine()



        sConsole.WriteLine(CStr(World.WorldChar.Count + World.WorldItem.Count) + " Objects accounted for")

        sConsole.WriteLine("Server started on '" + Environment.MachineName + "'")

        sConsole.WriteLine("Startup complete. items=" + CStr(ItemsCount) + ", chars=" + CStr(CharsCount) + ", defname=" + CStr(DefNameCount))
        sConsole.WriteLine("Press '?' for console commands")

        Listen()
    End Sub


    ''' <summary>
    ''' The implicit return variable starts at zero on each Get. Each access re-sums the counts over
    ''' all loaded files rather than caching them.
    ''' </summary>
    Public ReadOnly Property ItemsCount() As Integer
        Get
            For Each xFile As CScriptFile In ScpFiles
                ItemsCount += xFile.Items.Count
            Next
        End Get
    End Property

    Public ReadOnly Property CharsCount() As Integer
        Get
            For Each xFile As CScriptFile In ScpFiles
                CharsCount += xFile.Chars.Count
            Next
        End Get
    End Property

    Public ReadOnly Property DefNameCount() As Integer
        Get
            For Each xFile As CScriptFile In ScpFiles
                DefNameCount += xFile.DefName.Count
            Next
        End Get
    End Property
#End Region

#Region "Console"
    ''' <summary>
    ''' Reads commands until the console input ends, when ReadLine returns Nothing. Input is trimmed
    ''' and lower-cased, so "E" and "X" work in either case. Any unrecognised line is ignored.
    ''' </summary>
    Private Sub Listen()
        Dim cmd As String
        Dim End_ As Boolean = False

        Do While Not End_
            cmd = System.Console.ReadLine
            If cmd Is Nothing Then Exit Do
            cmd = cmd.Trim.ToLower

            If cmd = "#" Then
                sConsole.Log("ExportBaseItems()")
                ExportBaseItems()
                sConsole.WriteLine("done !")
            ElseIf cmd = "?" Then
                sConsole.WriteLine("Available Commands:")
                sConsole.WriteLine("# = Export Base Items/Npcs")
                sConsole.WriteLine("E = Export Ore Items")
                sConsole.WriteLine("X = Close Server")
                sConsole.WriteLine("Available Commands:")
            ElseIf cmd = "e" Then
                sConsole.Log("Executing ExportOreItems()")
                ExportOreItems()
                sConsole.WriteLine("done !")
            ElseIf cmd = "i" Then
                sConsole.Log("Cache artworks...")
                cache_Artwork = New CArtWork
                sConsole.Log("Cache verdata...")
                cache_Verdata = New CVerdata
                sConsole.Log("Cache TileData...")
                cache_Tiledata = New CTileDataInfo
                sConsole.Log("Cache RadarCol...")
                cache_RacarCol = New CRadarCol
                InitVerdataExport()
            ElseIf cmd = "x" Then
                ' Ends the whole process at once. Nothing after Listen in the constructor runs.
                Environment.Exit(0)
            End If

        Loop
    End Sub

    ''' <summary>
    ''' Builds per-metal copies of wearable items. For every ingot except iron, each wearable whose
    ''' resources use iron ingots is cloned, its resources, skill, name, armor, damage, colour and
    ''' category are rewritten, and the clones are written to one script file.
    ''' </summary>
    Private Sub ExportOreItems()
        sConsole.Log("Exporting Items...")
        ItemsOre.Clear()
        ItemsWear.Clear()
        NewItems.Clear()

        For Each xFile As CScriptFile In ScpFiles
            For Each xItem As CItemDef In xFile.Items
                If xItem.IsType("t_ingot") Then
                    ItemsOre.Add(xItem)

                End If
            Next
        Next

        For Each xFile As CScriptFile In ScpFiles
            For Each xItem As CItemDef In xFile.Items
                ' The same set of wearable types as ExportBaseItems uses. IsType is called once
                ' per type and the results are combined with Or.
                If xItem.IsType("t_armor") Or xItem.IsType("T_WEAPON_MACE_CROOK") Or xItem.IsType("t_weapon_mace_sharp") Or xItem.IsType("t_weapon_sword") Or xItem.IsType("t_weapon_fence") Or xItem.IsType("t_weapon_axe") Or xItem.IsType("t_shield") Or xItem.IsType("t_weapon_mace_smith") Or xItem.IsType("t_weapon_mace_pick") Or xItem.IsType("t_weapon_mace_staff") Then
                    ItemsWear.Add(xItem)
                End If

            Next
        Next

        For Each xOre As CItemDef In ItemsOre
            ' Two names come from the ingot. xMetalName is the full ingot name with "Lingo"
            ' removed, and it is appended to each clone's name. xName is only the last word, used
            ' to recognise iron.
            Dim xMetalName As String = xOre.Name.Replace("Lingo", "")
            Dim xName As String = LastNameOfLine(xOre.Name).Trim.ToLower
            Dim xColor As String = xOre.Color
            Dim xBase As String = xOre.BaseID
            ' The metal key, for example "i_ingot_gold" gives "gold". It builds the new ingot
            ' resource, the defname suffix and the colour reference.
            xBase = xBase.Replace("i_ingot_", "")

            ' Iron is skipped because the source wearables are already iron-based.
            If xName.ToLower <> "fer" Then

                sConsole.Log("Exporting '" & xBase.ToLower & "'...")
                For Each xWearItem As CItemDef In ItemsWear
                    ' InStr returns a position, and the bitwise Or of two positions is non-zero
                    ' when either text occurs, so the test passes for either ingot spelling.
                    If InStr(xWearItem.Resources, "ingot_fer") Or InStr(xWearItem.Resources, "ingot_iron") Then
                        Dim xNewItem As New CItemDef
                        xNewItem = xWearItem.Clone()

                        ' Only a hexadecimal BaseID is replaced. The numeric id moves to ID and
                        ' the clone gets the name-based id DefName_metal. Otherwise the clone
                        ' keeps the cloned BaseID.
                        If xWearItem.IsHexaDecimal(xWearItem.BaseID) Then
                            xNewItem.ID = xWearItem.BaseID
                            xNewItem.BaseID = xWearItem.DefName & "_" & xBase.ToLower
                        End If

                        xNewItem.Resources = xNewItem.Resources.Replace("ingot_fer", "ingot_" & xBase.ToLower)
                        xNewItem.Resources = xNewItem.Resources.Replace("ingot_iron", "ingot_" & xBase.ToLower)
                        Dim ListSkillMake As String() = New String() {}
                        If Not xNewItem.Skillmake Is Nothing Then ListSkillMake = xNewItem.Skillmake.Split(",")
                        Dim skillName As String
                        Dim xDev As Single
                        Dim xRange As String = ""
                        ' Every token containing a dot is taken as a skill level. For each one
                        ' xDev becomes level + (Defense/100 × level)/4, and the last such token
                        ' wins. For example, level 50.0 with Defense 120 gives 50 + 60/4 = 65.
                        For Each skillName In ListSkillMake
                            Dim vars As String() = skillName.Trim.Split(Chr(32))
                            Dim var As String
                            For Each var In vars
                                If InStr(var, ".") <> 0 Then
                                    xRange = var
                                    ' The dot is swapped for a comma before CSng, so the parse
                                    ' expects a comma-decimal culture. The result is turned back
                                    ' to a dot when it is written.
                                    xDev = CSng(var.Replace(".", ","))
                                    xDev = xDev + (CInt(xOre.Tag0("Defense")) / 100 * CDbl(xRange.Replace(".", ","))) / 4
                                End If
                            Next
                        Next
                        ' With no dotted token the skill text is left alone. Results of 100 or
                        ' more are capped at "100.0", so 90.0 with Defense 150 gives 123.75 and is
                        ' written as 100.0.
                        If xRange = "" Then
                        ElseIf xDev >= 100 Then
                            xNewItem.Skillmake = xNewItem.Skillmake.Replace(xRange, "100.0")
                        Else
                            ' Rounds to one decimal through the integer of xDev×10. For 65, "65"
                            ' has no dot, so ".0" is appended to the whole Skillmake string, which
                            ' gives "65.0" when the level is the last token.
                            xNewItem.Skillmake = xNewItem.Skillmake.Replace(xRange, CStr(CType((xDev * 10), Integer) / 10).Replace(",", "."))
                            If InStr(xNewItem.Skillmake, ".") > 0 Then
                            Else
                                xNewItem.Skillmake = xNewItem.Skillmake + ".0"
                            End If
                        End If


                        xNewItem.Name = xNewItem.Name + xMetalName.ToLower
                        If xNewItem.Armor.Trim <> "" And xNewItem.Armor.Trim <> "0" Then
                            ' Armor is scaled by Defense percent and rounded by CInt. For example,
                            ' armor 30 with Defense 120 becomes 36. Empty or zero armor is kept as
                            ' is.
                            xNewItem.Armor = CInt(CInt(xOre.Tag0("Defense")) / 100 * CInt(xNewItem.Armor.Trim))
                        End If
                        If xColor.Trim <> "" Then
                            ' The colour is first stored as a tag and only moved into the Color
                            ' property just before writing, in the output loop below.
                            xNewItem.SetTagValue("Color", "color_o_" & xBase.ToLower)
                        End If
                        xNewItem.Category = "Garvadex BlackSmith"
                        xNewItem.Subsection = xBase & " - " & xNewItem.Subsection

                        If xNewItem.Dam.Trim <> "" And xNewItem.Dam.Trim <> "0" Then
                            Try
                                ' Damage is read from the original item as "min,max" and each
                                ' bound is scaled like armor, so "5,10" with Defense 120 becomes
                                ' "6,12". A malformed value is logged and the clone keeps the
                                ' damage it was cloned with.
                                Dim ListDam As String() = xWearItem.Dam.Split(",")
                                Dim finalDam As Integer
                                Dim finalDam2 As Integer
                                finalDam = CInt(CInt(xOre.Tag0("Defense")) / 100 * CInt(ListDam(0)))
                                finalDam2 = CInt(CInt(xOre.Tag0("Defense")) / 100 * CInt(ListDam(1)))
                                xNewItem.Dam = finalDam & "," & finalDam2
                            Catch ex As Exception
                                sConsole.DEBUG_ERR("DAMAGE ERROR : " + xWearItem.Dam + "(" + ex.Message + ")")
                            End Try
                        End If
                        NewItems.Add(xNewItem)
                    End If
                Next
            End If


        Next

        ' FreeFile gives an unused file number for the legacy VB file functions. OpenMode.Output
        ' truncates any existing export.
        Dim FileDestination As Integer = FreeFile()

        FileOpen(FileDestination, Environment.CurrentDirectory & "\Export\Export Items Ore\Garvadex_item_misc_ore.scp", OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)
        PrintLine(FileDestination, "//****************************************************************************")
        PrintLine(FileDestination, "// Script by : Garvadex / Miratix (Northwind Shard) ©2001-2004")
        PrintLine(FileDestination, "// www.garvadex.example")
        PrintLine(FileDestination, "//****************************************************************************")
        PrintLine(FileDestination, "//")
        PrintLine(FileDestination, "")


        For Each xNewItem As CItemDef In NewItems
            ' Moves the stored colour tag into Color and clears the tag, so the colour reference
            ' is written as the item's colour.
            If xNewItem.Tag("Color") <> "" Then
                xNewItem.Color = xNewItem.Tag("Color")
                xNewItem.SetTagValue("Color", "")
            End If


            For Each st As String In xNewItem.GetScript
                PrintLine(FileDestination, st)
            Next

            PrintLine(FileDestination, "")
            PrintLine(FileDestination, "//---------------------------------")
            PrintLine(FileDestination, "")

        Next

        ' The script ends with an [EOF] marker after the last item.
        PrintLine(FileDestination, "[EOF]")
        FileClose(FileDestination)
    End Sub

    ''' <summary>
    ''' Writes three outputs in sequence on one file number: a script of all wearable definitions
    ''' plus one JPEG per item, an HTML page with a weapons table and an armour/clothing table, and
    ''' copies of every script file whose path contains "Npcs".
    ''' </summary>
    Private Sub ExportBaseItems()
        Dim FileDestination As Integer = FreeFile()
        FileOpen(FileDestination, Environment.CurrentDirectory & "\Export\Items\Garvadex_item_wearable.scp", OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)
        PrintLine(FileDestination, "//****************************************************************************")
        PrintLine(FileDestination, "// Script by : Garvadex / Miratix (Northwind Shard) ©2001-2004")
        PrintLine(FileDestination, "// www.garvadex.example")
        PrintLine(FileDestination, "//****************************************************************************")
        PrintLine(FileDestination, "//")
        PrintLine(FileDestination, "")
        For Each xFile As CScriptFile In ScpFiles
            For Each xItem As CItemDef In xFile.Items
                If xItem.IsType("t_armor") Or xItem.IsType("T_WEAPON_MACE_CROOK") Or xItem.IsType("t_weapon_mace_sharp") Or xItem.IsType("t_weapon_sword") Or xItem.IsType("t_weapon_fence") Or xItem.IsType("t_weapon_axe") Or xItem.IsType("t_shield") Or xItem.IsType("t_weapon_mace_smith") Or xItem.IsType("t_weapon_mace_pick") Or xItem.IsType("t_weapon_mace_staff") Then
                    Dim ItemID As String
                    If xItem.DefName <> "" Then
                        ItemID = xItem.DefName.Trim
                    Else
                        ItemID = xItem.BaseID.Trim
                    End If
                    ' An item whose DupeItem is set but empty has its Type cleared before its
                    ' script text is generated.
                    If Not xItem.DupeItem Is Nothing Then
                        If xItem.DupeItem = "" Then xItem.Type = ""
                    End If

                    For Each st As String In xItem.GetScript
                        PrintLine(FileDestination, st)
                    Next

                    PrintLine(FileDestination, "")
                    PrintLine(FileDestination, "//---------------------------------")
                    PrintLine(FileDestination, "")

                    'IMAGE
                    Dim iBmp As Bitmap = xItem.GetImage(Me)
                    ' Images are named after BaseID, which is the same file name the HTML tables
                    ' below point to. A later save for the same BaseID overwrites the file.
                    If Not iBmp Is Nothing Then iBmp.Save(Environment.CurrentDirectory & "\Export\HTML\" & xItem.BaseID & ".jpg", System.Drawing.Imaging.ImageFormat.Jpeg)
                End If
            Next
        Next

        PrintLine(FileDestination, "[EOF]")
        FileClose(FileDestination)

        ' The same file number is reused, which is valid because the script file was closed just
        ' above.
        FileOpen(FileDestination, Environment.CurrentDirectory & "\Export\HTML\iteminfo.html", OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)
        PrintLine(FileDestination, "<html><body background=""images/fond_02.jpg""><p align=center><h2>Armes/Armures/Vêtements de Garvadex</h2><h4>Dernière mise à jour le " + DateTime.Now.ToString + "</h4><table valign=top><tr valign=top><td>")
        PrintLine(FileDestination, "<table border=1 align=center bordercolor=black bgcolor=white cellspacing=2><tr><td><b>Image</b></td><td><b>Nom</b></td><td><b>Skill</b></td><td><b>Achetable</b></td></tr>")

        For Each xFile As CScriptFile In ScpFiles
            For Each xItem As CItemDef In xFile.Items


                ' The weapon table adds bows and crossbows, and leaves out armor and shields,
                ' compared with the script export.
                If xItem.IsType("T_WEAPON_MACE_CROOK") Or xItem.IsType("t_weapon_mace_sharp") Or xItem.IsType("t_weapon_sword") Or xItem.IsType("t_weapon_fence") Or xItem.IsType("t_weapon_axe") Or xItem.IsType("t_weapon_mace_smith") Or xItem.IsType("t_weapon_mace_pick") Or xItem.IsType("t_weapon_mace_staff") Or xItem.IsType("t_weapon_xbow") Or xItem.IsType("t_weapon_bow") Then

                    PrintLine(FileDestination, "<tr><td width=0 align=center bgcolor=black><img src=""" & xItem.BaseID & ".jpg""></td><td width=150>" + xItem.Name + "</td>")

                    Dim itemskill As String = xItem.Skill.ToUpper
                    PrintLine(FileDestination, "<td width=150>")
                    ' The weapon's skill, compared in upper case, is mapped to a display label.
                    ' Any other skill gets the fallback label.
                    Select Case itemskill
                        Case "FENCING"
                            PrintLine(FileDestination, "Armes d'escrime")
                        Case "MACEFIGHTING"
                            PrintLine(FileDestination, "Armes lourdes")
                        Case "WRESTLING"
                            PrintLine(FileDestination, "Combat à main nue")
                        Case "SWORDSMANSHIP"
                            PrintLine(FileDestination, "Armes légères")
                        Case "ARCHERY"
                            PrintLine(FileDestination, "Armes de tir")
                        Case Else
                            PrintLine(FileDestination, "Aucuns")
                    End Select

                    PrintLine(FileDestination, "</td>")
                    ' Any Rare tag value other than "0" shows the rare icon. Otherwise the item is
                    ' marked as purchasable.
                    If xItem.Tag0("Rare") <> "0" Then
                        PrintLine(FileDestination, "<td align=center><img src=""images/rare.gif""></td>")
                    Else
                        PrintLine(FileDestination, "<td align=center><img src=""images/check.gif""></td>")
                    End If

                    'Picture
                    Dim xBmp2 As Bitmap
                    PrintLine(FileDestination, "</tr>")
                    xBmp2 = xItem.GetImage(Me)
                    If Not xBmp2 Is Nothing Then xBmp2.Save(Environment.CurrentDirectory & "\Export\HTML\" & xItem.BaseID & ".jpg", System.Drawing.Imaging.ImageFormat.Jpeg)
                End If
            Next

        Next
        PrintLine(FileDestination, "</table></td><td>")

        PrintLine(FileDestination, "<table border=1 align=center bordercolor=black bgcolor=white cellspacing=2><tr><td><b>Image</b></td><td><b>Nom</b></td><td><b>Niveau</b></td></tr>")
        For Each xFile As CScriptFile In ScpFiles
            For Each xItem As CItemDef In xFile.Items
                If xItem.IsType("t_shield") Or xItem.IsType("t_clothing") Or xItem.IsType("t_armor") Or xItem.IsType("t_armor_leather") Then
                    ' Only items with a Skillmake value are listed in the armour/clothing table.
                    If Not xItem.Skillmake Is Nothing Then

                        PrintLine(FileDestination, "<tr><td width=0 align=center bgcolor=black><img src=""" & xItem.BaseID & ".jpg""></td><td width=150>" + xItem.Name + "</td>")
                        Dim itemskill As String = xItem.Skill.ToUpper
                        ' The Level tag is shown when it is not "0"; otherwise a dash is shown.
                        If xItem.Tag0("Level") <> "0" Then
                            PrintLine(FileDestination, "<td align=center>" & xItem.Tag0("Level") & "</td>")
                        Else
                            PrintLine(FileDestination, "<td align=center>-</td>")
                        End If

                        PrintLine(FileDestination, "</tr>")
                        'Picture
                        Dim xBmp2 As Bitmap
                        xBmp2 = xItem.GetImage(Me)
                        If Not xBmp2 Is Nothing Then xBmp2.Save(Environment.CurrentDirectory & "\Export\HTML\" & xItem.BaseID & ".jpg", System.Drawing.Imaging.ImageFormat.Jpeg)

                    End If

                End If
            Next

        Next

        PrintLine(FileDestination, "</td></tr>")
        PrintLine(FileDestination, "</table></p></body></html>")
        FileClose(FileDestination)
        For Each xFile As CScriptFile In ScpFiles
            ' Any file whose full path contains "Npcs" is saved under Export\Npcs with its
            ' original file name, so nested folders are flattened.
            If InStr(xFile.FullPath.FullName, "Npcs") Then
                xFile.SaveAs(Environment.CurrentDirectory & "\Export\Npcs\" & xFile.FullPath.Name)
            End If
        Next
    End Sub

#End Region

#Region "Import"
    ''' <summary>
    ''' Normalises the loaded scripts in place. It trims trailing blank or comment-only lines from
    ''' item and character events, calls Fix on each character, and strips tabs and surrounding
    ''' spaces from defname names and values. The constructor runs it before InitItemsDispID.
    ''' </summary>
    Private Sub scpGarbageCollector()
        For Each xFile As CScriptFile In ScpFiles
            For Each xItem As CItemDef In xFile.Items
                For Each xEvent As CEvent In xItem.Events
                    If xEvent.Lines.Count > 0 Then
                        Dim i As Integer = xEvent.Lines.Count - 1
                        ' Works backwards from the last line and stops at the first line that
                        ' still has content. Once the index reaches zero the loop exits, so with
                        ' more than one line the first line is not examined.
                        Do While RemoveComments(CStr(xEvent.Lines.Item(i))).Trim = ""
                            xEvent.Lines.RemoveAt(i)
                            i -= 1
                            If i <= 0 Then Exit Do
                        Loop
                    End If

                Next
            Next

            For Each xChar As CChardef In xFile.Chars
                xChar.Fix()

                For Each xEvent As CEvent In xChar.Events
                    If xEvent.Lines.Count > 0 Then
                        Dim i As Integer = xEvent.Lines.Count - 1
                        Do While RemoveComments(CStr(xEvent.Lines.Item(i))).Trim = ""
                            xEvent.Lines.RemoveAt(i)
                            i -= 1
                            If i <= 0 Then Exit Do
                        Loop
                    End If
                Next

            Next

            ' Tabs are removed before Trim, so names compare cleanly in GetDefnameValue.
            For i As Integer = 0 To xFile.DefName.Count - 1
                Dim xDefName As CDefname = xFile.DefName.Item(i)
                xDefName.Name = xDefName.Name.Replace(Chr(9), "").Trim
                xDefName.Value = xDefName.Value.Replace(Chr(9), "").Trim
            Next

        Next
    End Sub

    ''' <summary>
    ''' The replacement list is optional. When Remplacement.txt is absent, ReplaceAllTileID still
    ''' runs with whatever the new CStaticBlock holds.
    ''' </summary>
    Private Sub ReplaceStatics()
        sConsole.Log("Writing new statics...")

        Dim s As New CStaticBlock
        If File.Exists(Environment.CurrentDirectory + "\Import\" + "Remplacement.txt") Then s.LoadRemplacementFile(Environment.CurrentDirectory + "\Import\" + "Remplacement.txt")


        s.ReplaceAllTileID()

        sConsole.Log("finish !")
    End Sub

    ''' <summary>
    ''' Depth-first: a folder's *.scp files are added before its subfolders are visited. This sets
    ''' the ScpFiles order that decides which duplicate defname wins.
    ''' </summary>
    Private Sub LoadFiles(ByVal directory As DirectoryInfo)
        For Each xFile As FileInfo In directory.GetFiles("*.scp")
            sConsole.WriteLine("Loading file " + xFile.Name)

            Dim file As New CScriptFile(xFile.FullName)
            ScpFiles.Add(file)
        Next

        For Each xDir As DirectoryInfo In directory.GetDirectories
            LoadFiles(xDir)
        Next
    End Sub

    Private Sub InitVerdataExport()
        Dim STR As New CStaticBlock


        ' Lists of artwork indices. ArtworkUnused is used as a queue, and its head is taken for
        ' each move.
        Dim ArtworkUsed As ArrayList = cache_Artwork.GetHandledArt
        Dim VerdataUsed As ArrayList = cache_Verdata.GetHandledArt
        Dim ArtworkUnused As ArrayList = cache_Artwork.GetFreeArt
        Dim TileDataUsed(&H3FFF - 1) As Boolean
        Dim TileDataUnused(&H3FFF + 19) As Boolean

        ' For each entry with FileID 4, the art index is Block minus &H4000. If that art is in the
        ' handled list and its tile data has m_unknown5 = 0, the entry moves to the first free art
        ' slot. For example, Block &H4100 is art &H100, and free slot &H3000 makes the block
        ' &H7000.
        For i As Integer = 0 To ((cache_Verdata.VerdataData.Length - 1))
            Dim ArtID As Integer = cache_Verdata.VerdataData(i).Block - &H4000
            If cache_Verdata.VerdataData(i).FileID = 4 Then
                If ArtworkUsed.Contains(ArtID) Then
                    Dim xTileData As ItemData = cache_Tiledata.GetTileData(ArtID)
                    If xTileData.m_unknown5 = 0 Then
                        Dim xArtID As Integer = ArtworkUnused(0)
                        cache_Verdata.VerdataData(i).Block = xArtID + &H4000
                        ' Tile data is copied to the new index so the moved art keeps its
                        ' properties. The pair is also recorded so the statics are remapped below.
                        cache_Tiledata.SetTileData(xArtID, xTileData)
                        cache_Tiledata.SetTileData(ArtID, cache_Tiledata(ArtID))
                        sConsole.Log("0" & Hex(ArtID) & " -> 0" & Hex(xArtID) & " (" & xTileData.m_Name & ")")
                        ' The used slot is removed from the queue so the next move takes a
                        ' different one.
                        ArtworkUnused.RemoveAt(0)
                        STR.AddRemplacementID(ArtID, xArtID)
                    End If

                End If
            End If

        Next

        ' Saves happen only after every move is decided. The statics rewrite comes last and uses
        ' the replacement pairs gathered in the loop.
        sConsole.Log("saving RadarCol.mul...")
        cache_RacarCol.Save()
        sConsole.Log("saving Verdata.mul...")
        cache_Verdata.Save()
        sConsole.Log("saving TileData.mul...")
        cache_Tiledata.Save()
        sConsole.Log("saving Statics0.mul...")
        STR.ReplaceAllTileID()

        sConsole.Log("Done !")
    End Sub
#End Region

End Class
