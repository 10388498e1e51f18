' Holds one loaded script world and runs the tools that read it or export from it. Init must run
' first: it opens two client folders, caches body and skill data, loads every .scp file under
' SpherePath\scripts into World, trims events, initialises item and char display IDs, builds the
' category tree, then reads accounts and saves. The report and export methods then walk
' World.Items, World.Chars, World.Areas and World.DefNames, and write script, HTML or mul files
' under the current directory, or fill database tables. InitVerdataExport relocates art IDs, and
' then calls ExportAllItems, ExportOreItems and ExportBlackSmithMenu in that order, so they work
' on the remapped items. Option Compare Text makes string =, Select Case, InStr and default
' Replace comparisons case-insensitive throughout.
Option Compare Text

Imports Garvadex.UltimaOnline
Imports Garvadex.Scripts.Common
Imports System.Drawing
Imports System.Drawing.Imaging

Namespace Scripts

Public Class CServer

    ''' <summary>
    ''' Classifies leather craftables by their Subsection text in ExportCuirItems; a variable left
    ''' unassigned there keeps the default 0, which is not a member.
    ''' </summary>
    Private Enum ItemCuirType
        LEATHER_ARMOR = 1
        STUDDED_ARMOR = 2
        FEMALE_ARMOR = 3
        OS = 4
        HELMETS = 5
    End Enum

    ''' <summary>
    ''' Set only by the constructor; Init reads scripts from its "\scripts" subfolder and accounts
    ''' from "\accounts\sphereaccu.scp" beneath it.
    ''' </summary>
    Private xSpherePath As String
    Public ReadOnly Property SpherePath() As String
        Get
            Return xSpherePath
        End Get
    End Property

    Private xServerName As String
    Public ReadOnly Property ServerName() As String
        Get
            Return xServerName
        End Get
    End Property

    ''' <summary>
    ''' Starts as an empty array, so UBound is -1 before the first AddFunction and Length gives the
    ''' count logged at the end of Init.
    ''' </summary>
    Public Functions() As CFunction = New CFunction() {}

    Public Sub AddFunction(ByVal f As CFunction)
        ' Grows the array by exactly one slot and keeps the existing entries: with 2 functions
        ' UBound goes from 1 to 2, and the new function lands at index 2.
        ReDim Preserve Functions(UBound(Functions) + 1)
        Functions(UBound(Functions)) = f
    End Sub

    ''' <summary>
    ''' Every progress line and error in this class goes out through this event; World's LogEvent
    ''' and DefaultUOClient's Message are forwarded into it by the handlers at the end.
    ''' </summary>
    Public Event LogEvent(ByVal message As String)

    Protected Friend Sub LogLine(ByVal Str As String)
        RaiseEvent LogEvent(Str)
    End Sub

    Public ScpFiles As New List(Of CScriptFile)

    ''' <summary>
    ''' Created with this server as its owner; WithEvents lets World_LogEvent relay the world's own
    ''' log messages.
    ''' </summary>
    Public WithEvents World As CWorld = New CWorld(6144, 4096, Me)
    ''' <summary>
    ''' Stays Nothing if the account file or its folder is missing, because Init catches those
    ''' exceptions and leaves it unassigned.
    ''' </summary>
    Public Accounts As CAccount()

    ''' <summary>
    ''' Filled by CItemGroup.RebuildCategories in Init and read by ExportBlackSmithMenu, which
    ''' filters it per skill.
    ''' </summary>
    Public categories As CItemGroup = New CItemGroup

    Public Sub New(ByVal _SpherePath As String, ByVal _Servername As String)
        xServerName = _Servername
        xSpherePath = _SpherePath
    End Sub


    ''' <summary>
    ''' Lazily resolved: the first read builds a client with the default constructor and caches its
    ''' Path, and later reads return the cached DirectoryInfo.
    ''' </summary>
    Private xPathUO As System.IO.DirectoryInfo = Nothing
    Public ReadOnly Property PathUO() As System.IO.DirectoryInfo
        Get
            If xPathUO Is Nothing Then
                Dim muls As New CUltimaOnlineClient
                xPathUO = muls.Path
            End If
            Return xPathUO
        End Get
    End Property

#Region "DEFNAME"

    ''' <summary>
    ''' Linear scan of World.DefNames that returns the Value of the first match; under Option
    ''' Compare Text the = test ignores case anyway. An unknown name returns "", which callers treat
    ''' as "not found".
    ''' </summary>
    Public Function GetDefnameValue(ByVal Name As String) As String
        Name = Name.ToLower

        For Each d As CDefname In World.DefNames
            If d.Name = Name Then
                Return d.Value
            End If
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Each template is matched against Defname, Defname2 and BaseID through one Select Case, which
    ''' is case-insensitive here; the first template in list order wins and Nothing means no match.
    ''' </summary>
    Public Function GetTemplate(ByVal TemplateID As String) As CItemTemplate
        TemplateID = TemplateID.ToLower
        For Each template As CItemTemplate In World.ItemsTemplate
            Select Case TemplateID
                Case template.Defname, template.Defname2, template.BaseID
                    Return template
            End Select
        Next

        Return Nothing
    End Function

#End Region

    ''' <summary>
    ''' Caches built by Init from DefaultUOClient, in the order body definitions, body conversions,
    ''' skills.
    ''' </summary>
    Private BodyDef As CBodyDef
    Private BodyConv As CBodyConv
    Private Skills As CSkillFile

    ''' <summary>
    ''' DefaultUOClient comes from the no-argument constructor and is what UltimaOnlineClient
    ''' exposes; ImportedUOClient points at the "Import" folder and is the source that
    ''' InitVerdataExport reads and that statics0.mul is taken from.
    ''' </summary>
    Private WithEvents DefaultUOClient As CUltimaOnlineClient 'Il ne contient QUE le client AVANT modif des fichiers memoires
    Private WithEvents ImportedUOClient As CUltimaOnlineClient 'Il ne contient QUE le dossier d'export des fichiers memoires

    Public ReadOnly Property UltimaOnlineClient() As CUltimaOnlineClient
        Get
            Return DefaultUOClient
        End Get
    End Property

    ''' <summary>
    ''' Order matters: the clients exist before the caches that read them, every script file is
    ''' loaded before items and chars are initialised against World, and categories are built from
    ''' the initialised items.
    ''' </summary>
    Public Sub Init()
        ' GetEntryAssembly can return Nothing when the code is hosted from unmanaged code; the
        ' version banner is then skipped and startup goes on.
        Dim entryAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetEntryAssembly
        If entryAssembly IsNot Nothing Then
            Dim v As System.Version = entryAssembly.GetName.Version
            LogLine("Doppelganger Version " & v.Major & "." & v.Minor & "." & v.Build & ", Build " & v.Revision & " [WIN32] by www.garvadex.net")
            LogLine("Started at " & Date.Now.ToString)
            LogLine("")
        End If

        ' The imported client is rooted at CurrentDirectory\Import, so it depends on the process
        ' working directory rather than on SpherePath.
        ImportedUOClient = New CUltimaOnlineClient(New System.IO.DirectoryInfo(System.Environment.CurrentDirectory & "\Import"))
        DefaultUOClient = New CUltimaOnlineClient

        LogLine("Muls Path = " & DefaultUOClient.Path.FullName)
        LogLine("")

        LogLine("Cache Body.def")
        BodyDef = New CBodyDef(DefaultUOClient)

        LogLine("Cache BodyConv.def")
        BodyConv = New CBodyConv(DefaultUOClient)

        LogLine("Cache Skills...")
        Skills = New CSkillFile(DefaultUOClient)

        ' The timing covers only LoadFiles, not the cleanup and initialisation passes after it.
        Dim dbt As Date = Date.Now
        ' Only missing-folder and missing-file errors are caught; any other exception from parsing
        ' a script leaves Init at this point. When one is caught, startup continues with whatever
        ' files were already loaded.
        Try
            LoadFiles(New System.IO.DirectoryInfo(SpherePath & "\scripts"))
        Catch ex As System.IO.DirectoryNotFoundException
            LogLine("Erreur de chargement des scripts -> Répertoire non trouvé (SPHEREPATH=" & SpherePath & "\scripts)")
        Catch ex As System.IO.FileNotFoundException
            LogLine("Erreur de chargement des scripts -> Fichier non trouvé (SPHEREPATH=" & SpherePath & "\scripts)")
        End Try
        Dim det As Date = Date.Now
        LogLine("Scripts loaded in " & (det - dbt).TotalMilliseconds & "ms.")

        LogLine("Garbage Collector...")
        ' Trims trailing empty lines from events and normalises defnames before any item or char
        ' is analysed.
        scpGarbageCollector()

        LogLine("Analysing ItemDispID...")
        ' Runs only after every script file is loaded, so each item is initialised with the
        ' complete World.
        For Each item As CItemDef In World.Items
            item.InitializeItem(World)
        Next

        LogLine("Analysing CharDispID...")
        For Each npc As CChardef In World.Chars
            npc.InitializeID(World)
        Next

        LogLine("Building Categories...")
        ' Rebuilds Me.categories from World.Items; it runs after InitializeItem so the tree sees
        ' the initialised items.
        CItemGroup.RebuildCategories(Me.categories, Me.World.Items)

        LogLine("")
        LogLine("Loading Account...")
        Try
            ' On a missing path Accounts keeps its previous value (Nothing on a first run), and
            ' World.LoadSaves still runs.
            Accounts = CAccountMgr.GetAccounts(SpherePath & "\accounts\sphereaccu.scp")
        Catch ex As System.IO.DirectoryNotFoundException
            LogLine("Erreur de chargement des comptes -> Répertoire non trouvé (SPHEREPATH=" & SpherePath & "\accounts\sphereaccu.scp)")
        Catch ex As System.IO.FileNotFoundException
            LogLine("Erreur de chargement des comptes -> Fichier non trouvé (SPHEREPATH=" & SpherePath & "\accounts\sphereaccu.scp)")
        End Try
        World.LoadSaves()

        LogLine("")
        ' In VB + binds tighter than &, so the two counts are added before the text is joined: 10
        ' world chars and 5 world items log "15 Objects accounted for".
        LogLine(World.WorldChar.Count + World.WorldItem.Count & " Objects accounted for")
        LogLine("Server started on '" & Environment.MachineName & "'")
        LogLine("Startup complete. items=" & World.Items.Count & ", chars=" & World.Chars.Count & ", function=" & Functions.Length & ", defname=" & World.DefNames.Count & ", area=" & World.Areas.Count & ", skillmenu=" & World.SkillMenus.Count & ", template=" & World.ItemsTemplate.Count & ", worlditem=" & World.WorldItem.Count & ", worldchar=" & World.WorldChar.Count)
    End Sub

    ''' <summary>
    ''' Both sides are lower-cased and the first function in array order with a matching name is
    ''' returned; with an empty array the loop does nothing and Nothing comes back.
    ''' </summary>
    Public Function GetFunction(ByVal functionname As String) As CFunction
        functionname = functionname.ToLower
        Dim f As CFunction
        For Each f In Functions
            If f.Name.ToLower = functionname Then Return f
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Writes one AxisCats.scp with ITEMDEF, CHARDEF and AREADEF blocks plus the color defnames.
    ''' Reading the category, subsection and description keys from event lines also stores them on
    ''' the World objects, so the values stay after the export.
    ''' </summary>
    Public Sub ExportAxisScripts()
        Dim f As Integer
        ' FreeFile hands back an unused file number, which is then used by FileOpen, PrintLine and
        ' FileClose.
        f = FreeFile()
        FileOpen(f, System.Environment.CurrentDirectory & "/Export/AxisCats.scp", OpenMode.Output)

        For Each item As CItemDef In World.Items
            For Each _event As CEvent In item.Events
                For Each line As String In _event.Lines
                    ' String.StartsWith is not affected by Option Compare Text, so the prefix test
                    ' runs on a lower-cased copy while the value is cut from the trimmed original
                    ' so its case is kept.
                    Dim CleanedLine As String = line.ToLower.Trim
                    line = line.Trim

                    ' Any line beginning with the key matches, and a later matching line
                    ' overwrites an earlier one for the same item.
                    If CleanedLine.StartsWith("category") Then
                        item.Category = Common.GetValueAfter(Common.FirstPart(line), line).Trim
                    ElseIf CleanedLine.StartsWith("subsection") Then
                        item.Subsection = Common.GetValueAfter(Common.FirstPart(line), line).Trim
                    ElseIf CleanedLine.StartsWith("description") Then
                        item.Description = Common.GetValueAfter(Common.FirstPart(line), line).Trim
                    End If
                Next
            Next

            ' AndAlso binds tighter than OrElse, so a block is written when Category and
            ' Subsection are both set, or when DupeItem or Dupelist is set even without any
            ' category.
            If item.Category <> "" AndAlso item.Subsection <> "" OrElse (item.DupeItem <> "" OrElse item.Dupelist <> "") Then
                PrintLine(f, "[ITEMDEF " & item.BaseID & "]")
                If item.Name <> "" Then PrintLine(f, "NAME=" & item.Name)
                ' The ID line is written from DispID converted to hex, not from the ID text tested
                ' in the condition.
                If item.ID <> "" Then PrintLine(f, "ID=" & NumericToHexa(item.DispID))
                If item.Defname <> "" Then PrintLine(f, "DEFNAME=" & item.Defname)
                If item.Defname2 <> "" Then PrintLine(f, "DEFNAME2=" & item.Defname2)
                ' A dupe item that lacks any of category, subsection or description takes all
                ' three from the item it duplicates instead of its own values.
                If item.DupeItem <> "" Then
                    If item.Category = "" OrElse item.Description = "" OrElse (item.Subsection = "") Then
                        ' If the duplicated item can't be found, the error is logged and no
                        ' CATEGORY, SUBSECTION or DESCRIPTION line is written for this block.
                        Dim citem As CItemDef = CItemDef.GetItem(item.DupeItem, World)
                        If citem Is Nothing Then
                            LogLine("ERROR: in GetItem('" & item.DupeItem & "'), ItemSource(BaseID='" & item.BaseID & "',ScpFile='" & item.ScriptFile.FullPath.Name & ",Name='" & item.Name & "')")
                        Else
                            If citem.Category <> "" Then PrintLine(f, "CATEGORY=" & citem.Category)
                            If citem.Subsection <> "" Then PrintLine(f, "SUBSECTION=" & citem.Subsection)
                            ' DESCRIPTION is written only when a description exists, but it prints
                            ' the Name when there is one and falls back to the Description text
                            ' otherwise.
                            If citem.Description <> "" Then
                                If citem.Name <> "" Then
                                    PrintLine(f, "DESCRIPTION=" & citem.Name)
                                Else
                                    PrintLine(f, "DESCRIPTION=" & citem.Description)
                                End If
                            End If
                        End If
                    Else
                        PrintLine(f, "CATEGORY=" & item.Category)
                        PrintLine(f, "SUBSECTION=" & item.Subsection)
                        If item.Description <> "" Then
                            If item.Name <> "" Then
                                PrintLine(f, "DESCRIPTION=" & item.Name)
                            Else
                                PrintLine(f, "DESCRIPTION=" & item.Description)
                            End If
                        End If
                    End If
                Else
                    PrintLine(f, "CATEGORY=" & item.Category)
                    PrintLine(f, "SUBSECTION=" & item.Subsection)
                    If item.Description <> "" Then
                        If item.Name <> "" Then
                            PrintLine(f, "DESCRIPTION=" & item.Name)
                        Else
                            PrintLine(f, "DESCRIPTION=" & item.Description)
                        End If
                    End If

                    ' The blank separator line is written only on this branch; blocks for dupe
                    ' items end after their COLOR, DUPEITEM or DUPELIST lines.
                    PrintLine(f, "")
                End If

                ' Comparing a String with Nothing in VB treats Nothing as "", so this is a plain
                ' non-empty test.
                If item.Color <> Nothing Then PrintLine(f, "COLOR=" & item.Color)
                If item.DupeItem <> "" Then PrintLine(f, "DUPEITEM=" & item.DupeItem)
                If item.Dupelist <> "" Then PrintLine(f, "DUPELIST=" & item.Dupelist)
            End If

        Next


        ' Every char def gets a block, with CATEGORY and SUBSECTION written only when both are
        ' set.
        For Each npc As CChardef In World.Chars
            For Each _event As CEvent In npc.Events
                For Each line As String In _event.Lines
                    Dim CleanedLine As String = line.ToLower.Trim
                    line = line.Trim
                    If CleanedLine.StartsWith("category") Then
                        npc.Category = Common.GetValueAfter(Common.FirstPart(line), line).Trim
                    ElseIf CleanedLine.StartsWith("subsection") Then
                        npc.Subsection = Common.GetValueAfter(Common.FirstPart(line), line).Trim
                    ElseIf CleanedLine.StartsWith("description") Then
                        npc.Description = Common.GetValueAfter(Common.FirstPart(line), line).Trim
                    End If
                Next
            Next

            PrintLine(f, "[CHARDEF " & npc.BaseID & "]")
            If npc.Name <> "" Then PrintLine(f, "NAME=" & npc.Name)
            ' Unlike items, the char ID is written as its script text and is not converted from a
            ' numeric display ID.
            If npc.ID <> "" Then PrintLine(f, "ID=" & npc.ID)
            If npc.Defname <> "" Then PrintLine(f, "DEFNAME=" & npc.Defname)
            If npc.Defname2 <> "" Then PrintLine(f, "DEFNAME2=" & npc.Defname2)
            If npc.Category <> "" AndAlso npc.Subsection <> "" Then
                PrintLine(f, "CATEGORY=" & npc.Category)
                PrintLine(f, "SUBSECTION=" & npc.Subsection)
            End If
            If npc.Description <> "" Then PrintLine(f, "DESCRIPTION=" & npc.Description)
            If npc.Color <> Nothing Then PrintLine(f, "COLOR=" & npc.Color)

            PrintLine(f, "")
        Next

        For Each area As CAreaDef In World.Areas
            ' Areas whose BaseID contains "mines", in any case, are left out of the export.
            If Not area.BaseID.Trim.ToLower.Contains("mines") Then
                PrintLine(f, "[AREADEF " & area.BaseID & "]")
                If area.Name <> "" Then PrintLine(f, "NAME=" & area.Name)
                ' The position is written as X,Y,Z,Map, separated by commas.
                If area.P IsNot Nothing Then PrintLine(f, "P=" & area.P.X & "," & area.P.Y & "," & area.P.Z & "," & area.P.Map)
                If area.Group <> "" Then PrintLine(f, "GROUP=" & area.Group)
                PrintLine(f, "")
            End If
        Next

        ' Only defnames starting with "color_" go into this section, upper-cased, with a tab
        ' before the value.
        PrintLine(f, "[DEFNAME AXISCATS_DEFS]")
        For Each d As CDefname In World.DefNames
            If d.Name.ToLower.StartsWith("color_") Then PrintLine(f, d.Name.ToUpper & vbTab & d.Value)
        Next

        PrintLine(f, "")

        FileClose(f)
        LogLine("Completed !")
    End Sub

    ''' <summary>
    ''' Logs every buy or sell entry of a vendor template whose ItemID doesn't resolve to an item
    ''' def and isn't a known template name either. Nothing is written to a file; the output is the
    ''' log only.
    ''' </summary>
    Public Sub TemplateReport()
        Dim buyitem, sellitem As CItemTemplateItem
        Dim deftext As String
        For Each [template] As CItemTemplate In World.ItemsTemplate
            ' Or evaluates both counts; templates with no buy and no sell entries are skipped.
            If [template].BuyItems.Count > 0 Or [template].SellItems.Count > 0 Then
                For Each buyitem In [template].BuyItems
                    Dim citem As CItemDef = CItemDef.GetItem(buyitem.ItemID, World)
                    If citem Is Nothing Then
                        ' When no item def matches, the ID is tried as a defname; a non-empty
                        ' value then leads to a template lookup on the same ID.
                        deftext = GetDefnameValue(buyitem.ItemID)
                        If deftext <> "" Then
                            Dim t As CItemTemplate = GetTemplate(buyitem.ItemID)
                            If t Is Nothing Then
                                ' Logs the unresolved ID together with the template's top defname,
                                ' its quoted name when it has one, and the script file name.
                                LogLine("GetItem(" & buyitem.ItemID & ")" & " in " & [template].GetTopDefname() & IIf([template].Name = "", " ", " '" & [template].Name & "'") & ", SCP=" & [template].ScriptFile.FullPath.Name)
                            Else
                                For Each sellcitem As CItemTemplateItem In t.BuyItems
                                Next
                            End If
                        Else
                            ' Reached when the ID is neither an item def nor a defname.
                            LogLine("GetItem(" & buyitem.ItemID & ") DEFNAME='" & deftext & "'" & " in " & [template].GetTopDefname() & IIf([template].Name = "", " ", " '" & [template].Name & "'") & ", SCP=" & [template].ScriptFile.FullPath.Name)
                        End If
                    End If
                Next

                ' Same checks for sell entries; the loop variable declared for buy items is
                ' reused.
                For Each buyitem In [template].SellItems
                    Dim citem As CItemDef = CItemDef.GetItem(buyitem.ItemID, World)
                    If citem Is Nothing Then
                        deftext = GetDefnameValue(buyitem.ItemID)
                        If deftext <> "" Then
                            Dim t As CItemTemplate = GetTemplate(buyitem.ItemID)
                            If t Is Nothing Then
                                LogLine("GetItem(" & buyitem.ItemID & ")" & " in " & [template].GetTopDefname() & IIf([template].Name = "", " ", " '" & [template].Name & "'") & ", SCP=" & [template].ScriptFile.FullPath.Name)
                            Else
                                For Each sellcitem As CItemTemplateItem In t.SellItems
                                Next
                            End If
                        Else
                            LogLine("GetItem(" & buyitem.ItemID & ") DEFNAME='" & deftext & "'" & " in " & [template].GetTopDefname() & IIf([template].Name = "", " ", " '" & [template].Name & "'") & ", SCP=" & [template].ScriptFile.FullPath.Name)
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' For every ingot except raw glass and iron, it clones each ore-craftable item and gives the
    ''' clone a metal suffix, redirected resources, scaled skill, armor and damage values, a metal
    ''' event and a color. All clones go into one script file. The clones are not added to
    ''' World.Items, but older definitions with the same new BaseID are removed from it.
    ''' </summary>
    Public Sub ExportOreItems()
        LogLine("Exporting Items...")

        Dim ingot As New List(Of CItemDef)
        Dim craftingAble As New List(Of CItemDef)
        Dim newItems As New List(Of CItemDef)


        'Get Ore Objets
        For Each item As CItemDef In World.Items
            If item.IsType("t_ingot") AndAlso item.BaseID <> "i_glass_raw" Then ingot.Add(item)
        Next

        'Get OreCraftAble Objets
        For Each item As CItemDef In World.Items
            If item.CanBeCraftedWithOre Then craftingAble.Add(item)
        Next


        For inggotNumber As Integer = 0 To ingot.Count - 1
            Dim ing As CItemDef = ingot(inggotNumber)
            ' TypeMetal is the ingot name with the literal "Lingot%s%" removed (case-insensitive),
            ' e.g. "Lingot%s% X" gives " X"; the rest is appended to every clone's name below.
            Dim TypeMetal As String = Replace(ing.Name, "Lingot%s%", "", 1, -1, CompareMethod.Text)
            ' Metal is used only for the iron test below.
            Dim Metal As String = LastNameOfLine(ing.Name).Trim.ToLower
            Dim color As String = ing.Color
            Dim metalID As String = ""

            ' The metal key comes from Defname2, then Defname, then BaseID, with "i_ingot_"
            ' stripped by case-sensitive String.Replace: "i_ingot_copper" gives "copper".
            If ing.Defname2 <> "" Then
                metalID = ing.Defname2
            ElseIf ing.Defname <> "" Then
                metalID = ing.Defname
            ElseIf ing.BaseID <> "" Then
                metalID = ing.BaseID
            End If
            metalID = metalID.Replace("i_ingot_", "")

            ' Iron ingots, recognised by the name's last word "fer" or "_iron", produce no
            ' variants; the empty Then branch skips them.
            If Metal.ToLower = "fer" OrElse Metal.ToLower = "_iron" Then
            Else
                LogLine("Exporting '" & metalID.ToLower & "'...")

                For itemToExportNumber As Integer = 0 To craftingAble.Count - 1
                    Dim itemToExport As CItemDef = craftingAble(itemToExportNumber)

                    ' The new BaseID is the source Defname plus "_" plus the metal key, e.g.
                    ' "i_sword" and "copper" give "i_sword_copper".
                    Dim newItemBaseID As String = itemToExport.Defname & "_" & metalID.ToLower
                    Dim newItem As CItemDef

                    ' A definition already carrying that BaseID is removed from World.Items;
                    ' whichever branch runs, newItem is then replaced by the clone below.
                    newItem = CItemDef.GetItemWithBaseID(newItemBaseID, World)
                    If newItem Is Nothing Then
                        newItem = New CItemDef
                    Else
                        World.Items.Remove(newItem)
                        newItem = New CItemDef
                    End If

                    newItem = CType(itemToExport.Clone, CItemDef)

                    ' Both defnames are cleared so the clone doesn't carry the source item's
                    ' defnames.
                    newItem.Defname2 = ""
                    newItem.Defname = ""
                    ' Numeric or hex sources get the new named BaseID and an ID that points back
                    ' to the source Defname (or BaseID). Named sources keep the cloned BaseID and
                    ' get their own BaseID as ID.
                    If IsHexaDecimal(itemToExport.BaseID) Or IsNumeric(itemToExport.BaseID) Then
                        ' Is and = have equal precedence and run left to right, so this reads
                        ' "(Defname Is Nothing) = False", that is, Defname is not Nothing.
                        If itemToExport.Defname Is Nothing = False Then
                            If itemToExport.Defname <> "" Then
                                newItem.ID = itemToExport.Defname
                            Else
                                newItem.ID = itemToExport.BaseID
                            End If
                        Else
                            newItem.ID = itemToExport.BaseID
                        End If
                        newItem.BaseID = newItemBaseID
                    Else
                        newItem.ID = itemToExport.BaseID
                    End If
                    ' Both iron spellings in Resources are pointed at the metal's ingot,
                    ' case-insensitively: "4 i_ingot_iron" becomes "4 i_ingot_copper".
                    newItem.Resources = Replace(newItem.Resources, "ingot_fer", "ingot_" & metalID.ToLower, 1, -1, CompareMethod.Text)
                    newItem.Resources = Replace(newItem.Resources, "ingot_iron", "ingot_" & metalID.ToLower, 1, -1, CompareMethod.Text)

                    Dim amountX As String = ""
                    Dim plusDef As Single

                    ' Skillmake is split on commas and then on spaces; each numeric token becomes
                    ' amountX and resets plusDef, so the last number in the string wins.
                    Dim SkillMakeTab As String() = newItem.Skillmake.Split(","c)
                    ' The ingot's Defense tag drives every scaling step below; text that CSng
                    ' can't convert throws here and ends the whole export.
                    Dim dp As Single = CSng(ing.Tag0("Defense"))
                    For Each SkillMakeLines As String In SkillMakeTab
                        Dim SkillMakeLinesTab As String() = SkillMakeLines.Trim.Split(" "c)
                        For Each SkillMakeLine As String In SkillMakeLinesTab
                            If IsNumeric(SkillMakeLine) Then
                                amountX = SkillMakeLine
                                plusDef = CSng(SkillMakeLine)
                                ' Worked example: skill 40 with Defense 120 gives 40 + 120/100 ×
                                ' 40 / 4 = 40 + 12 = 52.
                                plusDef += dp / 100.0F * CDbl(amountX) / 4
                            End If
                        Next
                    Next

                    If newItem.Skillmake <> "" Then
                        If amountX = "" Then
                            ' Written with Console.Write, so this error doesn't pass through
                            ' LogEvent.
                            Console.Write("ERREUR in ExportOreItems(), Description : Erreur Loading SkillMake -> ('" & newItem.Skillmake & "') in " & itemToExport.BaseID & " in '" & itemToExport.ScriptFile.FullPath.Name & "'")
                        Else
                            ' And does not short-circuit, so def_StackAt100 is converted for every
                            ' item; if that defname is missing, CInt("") throws.
                            If plusDef >= 100 And CInt(World.Server.GetDefnameValue("def_StackAt100")) > 0 Then
                                ' String.Replace swaps every occurrence of the amount text in
                                ' Skillmake, not only the skill value.
                                newItem.Skillmake = newItem.Skillmake.Replace(amountX, "100.0")
                            Else
                                ' FormatNumber with one decimal place turns 52 into "52.0", using
                                ' the current culture's separators.
                                newItem.Skillmake = newItem.Skillmake.Replace(amountX, FormatNumber(plusDef, 1, TriState.True))
                            End If
                        End If
                    End If

                    newItem.Name &= TypeMetal.ToLower

                    ' The metal's event "e_<metal>" is added once, never twice.
                    If Not newItem.TEvents.Contains("e_" & metalID.ToLower) Then newItem.TEvents.Add("e_" & metalID.ToLower)

                    ' Armor is multiplied by Defense/100 and rounded by CInt, which rounds halves
                    ' to even: armor 30 with Defense 120 gives 36.
                    If newItem.Armor <> "" AndAlso newItem.Armor <> "0" Then newItem.Armor = CStr(CInt(CInt(ing.Tag0("Defense")) / 100 * CInt(newItem.Armor.Trim)))

                    If color.Trim <> "" Then
                        ' The color is kept as a defname reference in the Color tag for now and is
                        ' moved into COLOR when the file is written.
                        newItem.SetTagValue("Color", "color_o_" & metalID.ToLower)
                    End If
                    ' Category becomes "Craft - " plus the ingot's Description.
                    newItem.Category = "Craft - " & ing.Description

                    'Calculate Damage Modification
                    If newItem.Dam.Trim <> "" And newItem.Dam.Trim <> "0" Then

                        Try
                            Dim tab() As String = itemToExport.Dam.Split(","c)

                            If tab.Length > 1 Then
                                Dim Num1 As Integer = CInt(CSng(ing.Tag0("Defense")) / 100.0F * CSng(tab(0)))
                                Dim Num2 As Integer = CInt(CSng(ing.Tag0("Defense")) / 100.0F * CSng(tab(1)))

                                newItem.Dam = CStr(Num1) & "," & CStr(Num2)
                            Else
                                newItem.Dam = CStr(CInt(CSng(ing.Tag0("Defense")) / 100.0F * CDbl(newItem.Dam)))
                            End If
                        Catch ex As Exception
                            ' Conversion failures are logged and the clone is still added, keeping
                            ' the damage it inherited.
                            LogLine("DAMAGE ERROR : " & itemToExport.Dam & "(" & ex.Message & ")")
                        End Try
                    End If

                    newItems.Add(newItem)
                Next
            End If

        Next

        'Write New Items
        Dim a As Integer
        a = FreeFile()
        ' FileOpen doesn't create folders, so "Export\Export Items Ore" must exist under the
        ' current directory or the call throws.
        FileOpen(a, System.Environment.CurrentDirectory & "\Export\Export Items Ore\Garvadex_item_misc_ore.scp", OpenMode.Output)

        'InsertHeader
        PrintLine(a, "//****************************************************************************")
        PrintLine(a, "// Script by : Garvadex / Miratix (Example Shard) ©2001-2004")
        PrintLine(a, "// www.garvadex.net")
        PrintLine(a, "//****************************************************************************")
        PrintLine(a, "//")
        PrintLine(a, "")

        For Each item As CItemDef In newItems
            ' Every exported clone is tagged IsItemOre=1 just before its script is generated.
            item.SetTagValue("IsItemOre", "1")
            'Move the color tag into the COLOR property
            If item.Tag("Color") <> "" Then
                item.Color = item.Tag("Color")
                item.SetTagValue("Color", "")
            End If

            'Write Script
            For Each line As String In item.GetScript
                PrintLine(a, line)
            Next
            PrintLine(a, "")
            PrintLine(a, "//---------------------------------")
            PrintLine(a, "")
        Next

        'InsertFooter
        PrintLine(a, "[EOF]")
        FileClose(a)
    End Sub

    ''' <summary>
    ''' Writes an HTML table of every named item that has both Resources and Skillmake: its name,
    ''' the resources it needs with their counts, and the skills or tools required.
    ''' </summary>
    Public Sub ResourcesReport()
        Dim a As Integer
        a = FreeFile()
        FileOpen(a, System.Environment.CurrentDirectory & "\Export\Resources.html", OpenMode.Output)

        'InsertHeader
        PrintLine(a, "<html xmlns=""http://www.w3.org/1999/xhtml"">")
        PrintLine(a, "<body>")
        PrintLine(a, "<h2>Liste des objets pouvant être crée</h2>")
        PrintLine(a, "<table width=100% border=1>")
        PrintLine(a, "<tr><td><b>Nom de l'objet</b></td><td><b>Ressources demandés</b></td><td><b>Compétances et outils requis</b></td></tr>")

        For Each item As CItemDef In World.Items
            Try
                ' Both conditions are evaluated (And doesn't short-circuit); items missing either
                ' are skipped without a message.
                If item.Resources <> "" And item.Skillmake <> "" Then
                    If item.Name <> "" Then
                        Dim Resources As CItemResource() = item.GetResourcesList(World)

                        PrintLine(a, "<tr>")
                        PrintLine(a, "<td>")
                        PrintLine(a, Common.ASCII2Unicode(Common.RemovePlurialKeys(item.Name)))
                        PrintLine(a, "</td>")
                        PrintLine(a, "<td>")
                        For Each ressource As CItemResource In Resources
                            Dim Name As String = ressource.GetName
                            ' Plural keys are resolved from the amount, "%s%" before "%s" so no
                            ' stray "%" is left: "ingot%s%" gives "ingots" for 3 and "ingot" for
                            ' 1.
                            If ressource.Number > 1 Then
                                Name = Replace(Name, "%s%", "s", 1, -1, CompareMethod.Binary)
                                Name = Replace(Name, "%s", "s", 1, -1, CompareMethod.Text)
                            Else
                                Name = Replace(Name, "%s%", "", 1, -1, CompareMethod.Text)
                                Name = Replace(Name, "%s", "", 1, -1, CompareMethod.Text)
                            End If

                            PrintLine(a, ressource.Number & " " & Common.ASCII2Unicode(Name) & "<br />")
                        Next
                        PrintLine(a, "</td>")
                        PrintLine(a, "<td>")
                        For Each requirement As CSkillMakeValue In item.GetSkillMakeList(World)
                            Dim ReqName As String = requirement.GetName
                            ' The exception is caught per item below and logged against the item's
                            ' script file; the report continues with the next item.
                            If ReqName = "" Then Throw New Exception("ERROR in SkillMake Evaling -> '" & item.Skillmake & "' in Item = " & item.BaseID)
                            ' Type requirements print only their name; skill requirements print
                            ' the skill title followed by the value formatted by Common.Fval.
                            If requirement.IsType Then
                                PrintLine(a, ReqName & "<br />")
                            Else
                                PrintLine(a, requirement.Skill.Title & " " & Common.Fval(requirement.Number) & "<br />")
                            End If
                        Next
                        PrintLine(a, "</td>")
                        PrintLine(a, "</tr>")
                    Else
                        ' Items with resources and skillmake but no name are logged as warnings
                        ' and get no row.
                        CLog.Log(item.ScriptFile, 0, "WARNING : Please Set NAME Property to item " & item.BaseID)
                    End If
                End If
            Catch ex As Exception
                CLog.Log(item.ScriptFile, 0, ex.Message)
            End Try
        Next

        PrintLine(a, "</table>")
        PrintLine(a, "</body>")
        PrintLine(a, "</html>")
        FileClose(a)
    End Sub

    ''' <summary>
    ''' Writes two HTML pages: iteminfo.html with a weapons table beside an armor and clothing
    ''' table, and charinfo.html with one row per char def whose category carries the marker text.
    ''' An image file named after each BaseID is saved next to each page, matching the img tags.
    ''' </summary>
    Private Sub HTML_Report_ItemAndChar()
        Dim a As Integer = FreeFile()
        Dim CurDir As New System.IO.DirectoryInfo(Environment.CurrentDirectory & "\Export\ItemReport\")

        ' The report folder is created when missing, so FileOpen can open the page inside it.
        If Not CurDir.Exists Then CurDir.Create()
        FileOpen(a, CurDir.FullName & "\iteminfo.html", OpenMode.Output)

        PrintLine(a, "<html xmlns=""http://www.w3.org/1999/xhtml""><body background=""../images/fond_02.jpg""><p align=center><h2>Armes/Armures/Vêtements de Garvadex</h2><h4>Dernière mise à jour le " & Date.Now.ToString & "</h4><table valign=top><tr valign=top><td>")
        PrintLine(a, "<table border=1 align=center bordercolor=black bgcolor=white cellspacing=2><tr><td><b>Image</b></td><td><b>Nom</b></td><td><b>Skill</b></td><td><b>Achetable</b></td></tr>")

        Dim name As String
        Dim img As Bitmap
        For Each wep As CItemDef In Me.World.Items
            ' Or evaluates all ten type checks; only uncolored items of one of these weapon types
            ' are listed.
            If (wep.IsType("T_WEAPON_MACE_CROOK") Or wep.IsType("t_weapon_mace_sharp") Or wep.IsType("t_weapon_sword") Or wep.IsType("t_weapon_fence") Or wep.IsType("t_weapon_axe") Or wep.IsType("t_weapon_mace_smith") Or wep.IsType("t_weapon_mace_pick") Or wep.IsType("t_weapon_mace_staff") Or wep.IsType("t_weapon_xbow") Or wep.IsType("t_weapon_bow")) And wep.Color = "" Then

                PrintLine(a, "<tr><td width=0 align=center bgcolor=black><img src=""" & wep.BaseID & ".jpg""></td><td width=150>" & wep.Name & "</td>")

                ' The skill is upper-cased and mapped to a label; any other value, including an
                ' empty one, prints "Aucuns".
                name = wep.Skill.ToUpper
                PrintLine(a, "<td width=150>")
                Select Case name
                    Case "FENCING"
                        PrintLine(a, "Armes d'escrime")
                    Case "MACEFIGHTING"
                        PrintLine(a, "Armes lourdes")
                    Case "WRESTLING"
                        PrintLine(a, "Combat à main nue")
                    Case "SWORDSMANSHIP"
                        PrintLine(a, "Armes légères")
                    Case "ARCHERY"
                        PrintLine(a, "Armes de tir")
                    Case Else
                        PrintLine(a, "Aucuns")
                End Select
                PrintLine(a, "</td>")

                ' Any Rare tag value other than "0" shows the rare image.
                If wep.Tag0("Rare") <> "0" Then
                    PrintLine(a, "<td align=center><img src=""images/rare.gif""></td>")
                Else
                    PrintLine(a, "<td align=center><img src=""images/check.gif""></td>")
                End If

                PrintLine(a, "</tr>")
                ' The image is taken after the row is written; when GetImage returns Nothing no
                ' file is saved, even though the row still names one.
                img = wep.GetImage(Me)
                If Not img Is Nothing Then img.Save(System.Environment.CurrentDirectory & "\Export\ItemReport\" & wep.BaseID & ".jpg", System.Drawing.Imaging.ImageFormat.Jpeg)
            End If
        Next

        PrintLine(a, "</table></td><td>")

        PrintLine(a, "<table border=1 align=center bordercolor=black bgcolor=white cellspacing=2><tr><td><b>Image</b></td><td><b>Nom</b></td><td><b>Niveau</b></td></tr>")
        For Each wep As CItemDef In Me.World.Items
            ' Shields, clothing and armor are listed only when uncolored and craftable, that is,
            ' with a non-empty Skillmake.
            If (wep.IsType("t_shield") Or wep.IsType("t_clothing") Or wep.IsType("t_armor") Or wep.IsType("t_armor_leather")) And wep.Color = "" Then
                If wep.Skillmake <> "" Then
                    PrintLine(a, "<tr><td width=0 align=center bgcolor=black><img src=""" & wep.BaseID & ".jpg""></td><td width=150>" & wep.Name & "</td>")
                    name = wep.Skill.ToUpper
                    ' A Level tag of "0" is shown as "-".
                    If wep.Tag0("Level") <> "0" Then
                        PrintLine(a, "<td align=center>" & wep.Tag0("Level") & "</td>")
                    Else
                        PrintLine(a, "<td align=center>-</td>")
                    End If
                    PrintLine(a, "</tr>")

                    img = wep.GetImage(Me)
                    If Not img Is Nothing Then img.Save(System.Environment.CurrentDirectory & "\Export\ItemReport\" & wep.BaseID & ".jpg", System.Drawing.Imaging.ImageFormat.Jpeg)
                End If
            End If
        Next

        PrintLine(a, "</td></tr>")

        PrintLine(a, "</table></p></body></html>")
        FileClose(a)

        'Chardef
        a = FreeFile()
        CurDir = New System.IO.DirectoryInfo(System.Environment.CurrentDirectory & "\Export\CharReport\")

        If Not CurDir.Exists Then CurDir.Create()
        FileOpen(a, CurDir.FullName & "\charinfo.html", OpenMode.Output)
        PrintLine(a, "<html xmlns=""http://www.w3.org/1999/xhtml"">")
        PrintLine(a, "<head></head>")
        PrintLine(a, "<body background=""../images/fond_02.jpg"">")
        PrintLine(a, "<h2>Animaux de Garvadex</h2>")
        PrintLine(a, "<h4>Dernière mise à jour le " & Date.Now.ToString & "</h4>")
        PrintLine(a, "<table width=100% border=1 cellspacing=0 cellpadding=5>")

        For Each npc As CChardef In World.Chars
            ' Concatenating with "" turns a Nothing category into "", so ToUpper can't fail; the
            ' marker is matched anywhere in the upper-cased text.
            If ("" & npc.Category).ToUpper.IndexOf("GARVADEX") >= 0 Then
                ' GetAnimation returns an Object that is cast to Bitmap; chars without an
                ' animation still get a row but no image file.
                Dim info As Object = npc.GetAnimation(World)

                If info IsNot Nothing Then
                    Dim bit As Bitmap = CType(info, Bitmap)
                    Dim jpegfile As New CJpeg
                    jpegfile.ConvertToJPG(bit, System.Environment.CurrentDirectory & "\Export\CharReport\" & npc.BaseID & ".jpg", 80)
                End If

                PrintLine(a, "<tr bgcolor=white>")
                PrintLine(a, "    <td bgcolor=black valign=middle align=center>")
                PrintLine(a, "        <img src=""" & npc.BaseID & ".jpg"">")
                PrintLine(a, "    </td>")
                PrintLine(a, "    <td>")
                PrintLine(a, "        " & npc.Name)
                PrintLine(a, "    </td>")
                PrintLine(a, "    <td>")
                ' The three stat columns come from GetOverridesProperty for "str", "dex" and
                ' "int".
                PrintLine(a, "        " & npc.GetOverridesProperty("str"))
                PrintLine(a, "    </td>")
                PrintLine(a, "    <td>")
                PrintLine(a, "        " & npc.GetOverridesProperty("dex"))
                PrintLine(a, "    </td>")
                PrintLine(a, "    <td>")
                PrintLine(a, "        " & npc.GetOverridesProperty("int"))
                PrintLine(a, "    </td>")
                PrintLine(a, "</tr>")
            End If
        Next

        PrintLine(a, "</table>")
        PrintLine(a, "</body></html>")
        FileClose(a)
    End Sub

    ''' <summary>
    ''' Mirrors the script tree into a sibling folder named path &amp; "_new". CreateDirectory does
    ''' nothing if that folder already exists. It is given the full path: under Mono a relative
    ''' SpherePath joined with "\" would otherwise make one folder named "shard\scripts_new".
    ''' </summary>
    Private Sub ExportAllItems(ByVal path As String, ByVal st As CStaticReplacer)
        Dim d As System.IO.DirectoryInfo = System.IO.Directory.CreateDirectory(System.IO.Path.GetFullPath(path & "_new"))
        Dim dNew As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(path & "_new")
        Dim dOld As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(path)

        ' The copy starts at the script root, and the subfolder tree is mirrored as it goes.
        ExportAllItemsForDir(dOld, dNew, st)

    End Sub

    ''' <summary>
    ''' Depth first: each subfolder is recreated under dNew (CreateSubdirectory does nothing if it
    ''' exists) and handled before this folder's own files.
    ''' </summary>
    Private Sub ExportAllItemsForDir(ByVal dOld As System.IO.DirectoryInfo, ByVal dNew As System.IO.DirectoryInfo, ByVal st As CStaticReplacer)
        For Each d As System.IO.DirectoryInfo In dOld.GetDirectories
            ExportAllItemsForDir(d, dNew.CreateSubdirectory(d.Name), st)
        Next

        For Each File As System.IO.FileInfo In dOld.GetFiles("*.scp")
            ' InStr returns 0 when the text is absent, so any file whose full path, folder names
            ' included, contains "npc" or "_defs" is skipped.
            If InStr(File.FullName.ToLower, "npc") = 0 And InStr(File.FullName.ToLower, "_defs") = 0 Then
                Me.ExportAllItemsForFile(File, dNew, st)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Reads the whole file in the system default ANSI encoding without BOM detection, applies
    ''' every replacement, and writes the result only if something changed; unchanged files are not
    ''' copied into the new tree.
    ''' </summary>
    Private Sub ExportAllItemsForFile(ByVal File As System.IO.FileInfo, ByVal dir As System.IO.DirectoryInfo, ByVal st As CStaticReplacer)
        Dim ContentFile As String = ""
        LogLine("Reading " & File.FullName & "...")
        Dim s As New IO.StreamReader(File.FullName, System.Text.Encoding.Default, False)
        ContentFile = s.ReadToEnd()

        Dim ori As String = ContentFile
        s.Close()

        LogLine("Replace Values...")

        ' Because rules run in list order on the text already replaced, a rule A→B followed by B→C
        ' turns A into C.
        For Each remp As CStaticReplacer.CRemplacementID In st.RemplacementIDs
            Dim OldID, NewID As String
            OldID = NumericToHexa(remp.oldID)
            NewID = NumericToHexa(remp.newID)
            ' Only whole IDs are replaced, and rules are applied in list order to the
            ' already-replaced text.
            ContentFile = System.Text.RegularExpressions.Regex.Replace(ContentFile, "\b" & OldID & "\b", NewID, System.Text.RegularExpressions.RegexOptions.IgnoreCase Or System.Text.RegularExpressions.RegexOptions.Multiline)
        Next

        If ContentFile <> ori Then
            LogLine("Writing " & File.FullName & "...")
            ' The file is written under the same name in the mirrored folder, overwriting any
            ' earlier output (False means no append), in the same default encoding it was read
            ' with.
            Dim s2 As New System.IO.StreamWriter(dir.FullName & "\" & File.Name, False, System.Text.Encoding.Default)
            s2.Write(ContentFile)
            s2.Close()
        End If

    End Sub

    ''' <summary>
    ''' Removes trailing lines that are empty once comments are stripped, from every item and char
    ''' event, and strips tabs and outer spaces from every defname name and value. Blank lines
    ''' inside an event are kept.
    ''' </summary>
    Private Sub scpGarbageCollector()
        For Each item As CItemDef In Me.World.Items
            For Each ev As CEvent In item.Events
                If ev.Lines.Count > 0 Then
                    ' Walks backwards from the last line and stops at the first line with content:
                    ' for ["a", "// x", ""], indices 2 and 1 are removed and "a" stays.
                    Dim i As Integer = ev.Lines.Count - 1
                    While RemoveComments(ev.Lines(i)).Trim = ""
                        ev.Lines.RemoveAt(i)
                        i -= 1
                        ' Checking after the decrement stops the loop before it reads index -1
                        ' when every line of the event was empty.
                        If i < 0 Then Exit While
                    End While
                End If

            Next
        Next

        For Each npc As CChardef In Me.World.Chars
            ' Fix runs on each char before its events are trimmed.
            npc.Fix()
            For Each ev As CEvent In npc.Events
                If ev.Lines.Count > 0 Then
                    Dim i As Integer = ev.Lines.Count - 1
                    While RemoveComments(ev.Lines(i)).Trim = ""
                        ev.Lines.RemoveAt(i)
                        i -= 1
                        If i < 0 Then Exit While
                    End While
                End If

            Next
        Next

        Dim a As Integer
        For a = 0 To Me.World.DefNames.Count - 1
            ' Every tab is removed, not just leading or trailing ones, before trimming; Name and
            ' Value must not be Nothing here.
            Me.World.DefNames(a).Name = Me.World.DefNames(a).Name.Replace(vbTab, "").Trim
            Me.World.DefNames(a).Value = Me.World.DefNames(a).Value.Replace(vbTab, "").Trim
        Next
    End Sub

    ''' <summary>
    ''' Writes the verdata patches into the default client's folder, then defragments the client
    ''' files; the defrag runs after the patch.
    ''' </summary>
    Public Sub PatchVerdata()
        LogLine("Start patching " & DefaultUOClient.Verdata.File.FullName & " to " & DefaultUOClient.Path.FullName)
        DefaultUOClient.Verdata.PatchVerdata(DefaultUOClient.Path.FullName)
        DefaultUOClient.DefragUOFile()
        LogLine("Completed !")
    End Sub

    ''' <summary>
    ''' Writes an Itemdef block for each verdata art entry at or above &amp;H4000 whose ID, the
    ''' index minus &amp;H4000, no scripted item uses as DispID. The tile name, flags and weight
    ''' come from the default client's tiledata.
    ''' </summary>
    Public Sub GenerateScp()
        Dim f As Integer
        f = FreeFile()
        FileOpen(f, System.Environment.CurrentDirectory & "\Export\Items\GenerateScp.scp", OpenMode.Output)


        For Each ent As CVerdataEntry In DefaultUOClient.Verdata.VerdataData
            If ent.FileID = CVerdata.TFileID.Art AndAlso ent.Index >= &H4000 Then
                Dim id As Integer = ent.Index - &H4000
                Dim itm As Ultima.ItemData = DefaultUOClient.TileData.GetTileData(id)
                Dim trouve As Boolean = False

                ' Linear search over all items, so the cost grows with art entries times items;
                ' the first match ends it.
                For Each scriptItem As CItemDef In Me.World.Items
                    If scriptItem.DispID = id Then
                        trouve = True
                        Exit For
                    End If
                Next

                If Not trouve Then
                    ' The header is "0" plus Hex(id): id 1234 gives "[Itemdef 04D2]".
                    PrintLine(f, "[Itemdef 0" & Hex(id) & "]")
                    PrintLine(f, "Name=" & itm.m_Name)
                    Dim FolderCat As String = "Others"
                    ' Flags are tested in a fixed order and the first match wins, so a tile
                    ' flagged both Weapon and Wearable becomes t_weapon_sword. The
                    ' Bridge-and-Surface case sets the Stairs subsection but writes no Type line.
                    If (itm.m_Flags And Ultima.TileFlag.Armor) = Ultima.TileFlag.Armor Then
                        PrintLine(f, "Type=t_armor")
                        FolderCat = "Armors"
                    ElseIf (itm.m_Flags And Ultima.TileFlag.Weapon) = Ultima.TileFlag.Weapon Then
                        PrintLine(f, "Type=t_weapon_sword")
                        FolderCat = "Weapons"
                    ElseIf (itm.m_Flags And Ultima.TileFlag.Wearable) = Ultima.TileFlag.Wearable Then
                        PrintLine(f, "Type=t_eq_script")
                        FolderCat = "Wearable"
                    ElseIf (itm.m_Flags And Ultima.TileFlag.Wall) = Ultima.TileFlag.Wall Then
                        PrintLine(f, "TYPE=T_WALL")
                        FolderCat = "Walls"
                    ElseIf (itm.m_Flags And Ultima.TileFlag.Roof) = Ultima.TileFlag.Roof Then
                        PrintLine(f, "TYPE=t_roof")
                        FolderCat = "Roofs"
                    ElseIf (itm.m_Flags And Ultima.TileFlag.Door) = Ultima.TileFlag.Door Then
                        PrintLine(f, "TYPE=t_door")
                        FolderCat = "Doors"
                    ElseIf (itm.m_Flags And Ultima.TileFlag.Bridge) = Ultima.TileFlag.Bridge AndAlso (itm.m_Flags And Ultima.TileFlag.Surface) = Ultima.TileFlag.Surface Then
                        FolderCat = "Stairs"
                    Else
                        PrintLine(f, "Type=t_normal")
                    End If
                    ' Weight is written only when positive.
                    If itm.m_Weight > 0 Then PrintLine(f, "Weight=" & itm.m_Weight)

                    PrintLine(f, "")
                    ' Every generated block is filed under Category=Imported, with the subsection
                    ' chosen above and the tile name as description.
                    PrintLine(f, "Category=Imported")
                    PrintLine(f, "Subsection=" & FolderCat)
                    PrintLine(f, "Description=" & itm.m_Name)
                    PrintLine(f, "")
                    PrintLine(f, "// ********************************")
                    PrintLine(f, "")


                End If
            End If
        Next

        FileClose(f)
    End Sub

    ''' <summary>
    ''' Loads the .scp files of this folder first, then each subfolder recursively; each CScriptFile
    ''' is built against World and kept in ScpFiles. GetFiles does not guarantee any order, and a
    ''' missing folder throws to the caller.
    ''' </summary>
    Private Sub LoadFiles(ByVal directory As System.IO.DirectoryInfo)
        Dim f As System.IO.FileInfo
        For Each f In directory.GetFiles("*.scp")
            LogLine("Loading file " & f.Name)
            Dim sf As New CScriptFile(f.FullName, World)
            Me.ScpFiles.Add(sf)
        Next

        Dim d As System.IO.DirectoryInfo
        For Each d In directory.GetDirectories()
            LoadFiles(d)
        Next

    End Sub

#Region "Verdata"

    ''' <summary>
    ''' Moves every imported verdata art entry that isn't kept in place to the next free ID from the
    ''' default client. Tiledata and radar colors move with the entry, the old slot is restored from
    ''' the default files, and each move is recorded as an old→new mapping. The mul files are then
    ''' saved, the mappings are applied to the items, and the script, ore, crafting and statics
    ''' exports run.
    ''' </summary>
    Public Sub InitVerdataExport()
        Dim IntraVerdata As New CVerdata(ImportedUOClient)
        Dim intratiledata As New CTileDataInfo(ImportedUOClient)
        Dim IntraRadarcol As New CRadarCol(ImportedUOClient)

        Dim StaticRemp As New CStaticReplacer


        Dim ArtWorkIDsToKeep As List(Of Integer) = IntraVerdata.GetHandledArt() ' Récupère les ID utilisé par le client
        ' Pool of target IDs: it shrinks below as IDs are reserved or used, and ArtWorkIDs(0) is
        ' always the next target.
        Dim ArtWorkIDs As List(Of Integer) = DefaultUOClient.GetAvailableItemIDs
        Dim idsToRemove As New ArrayList
        Dim DefaultMuls As New CUltimaOnlineClient(New System.IO.DirectoryInfo(System.Environment.CurrentDirectory & "\Import\default_uo_files"))
        Dim DefaultRadarColMuls As New CRadarCol(DefaultMuls)

        'Récupère les ID à garder de manière définitive
        LogLine("Import Artworks.txt...")
        ' IDs listed in this file are never taken out of the pool below, so imported art with
        ' those IDs stays where it is.
        Dim ArtWorkException As ArrayList = CArray.GetIntArrayFromFile(System.Environment.CurrentDirectory & "\Import\Exceptions\artworks.txt")

        LogLine("Import Body.def...")
        Dim DefaultBodyDef As New CBodyDef(New System.IO.FileInfo(System.Environment.CurrentDirectory & "\Import\CopieAtEndOf_body.def"))

        ' Body definitions are copied unchanged from Import to Export.
        DefaultBodyDef.SaveAs(New System.IO.FileInfo(System.Environment.CurrentDirectory & "\Export\CopieAtEndOf_body.def"))

        LogLine("Import Original Tiledata.mul")
        ' Original tiledata, read from Import\default_uo_files, is what gets written back into
        ' each vacated slot.
        Dim DefaultTileData As New CTileDataInfo(New CUltimaOnlineClient(New System.IO.DirectoryInfo(System.Environment.CurrentDirectory & "\Import\default_uo_files")))

        LogLine("Comparing IDs...")
        Dim FuturChangeItems As New ArrayList

        ' Genère les ID à relocaliser
        For ArtNumber1 As Integer = 0 To ArtWorkIDs.Count - 1
            For ArtNumber2 As Integer = 0 To IntraVerdata.VerdataData.Length - 1
                Dim CurrentID As Integer = IntraVerdata.VerdataData(ArtNumber2).Index - &H4000
                If ArtWorkIDs(ArtNumber1) = CurrentID And Not ArtWorkException.Contains(CurrentID) Then
                    FuturChangeItems.Add(ArtWorkIDs(ArtNumber1))
                End If
            Next
        Next

        ' List.Remove drops the first occurrence and returns False when there is none, so
        ' duplicates collected above do no harm.
        For Each i As Integer In FuturChangeItems
            ArtWorkIDs.Remove(i)
        Next

        'Déplace les ARTS
        For VerdataItemNumber As Integer = 0 To IntraVerdata.VerdataData.Length - 1
            If IntraVerdata.VerdataData(VerdataItemNumber).FileID = CVerdata.TFileID.Art Then
                ' RealNumberID keeps the raw verdata index, which is also the radar color index
                ' used below.
                Dim RealNumberID As Integer = IntraVerdata.VerdataData(VerdataItemNumber).Index
                Dim CurrentItemID As Integer = IntraVerdata.VerdataData(VerdataItemNumber).Index - &H4000
                Dim NewItemID As Integer

                'Controle si l'ID utilisé par le client à changé dans une version plus récente 
                If Not ArtWorkIDs.Contains(CurrentItemID) Then
                    'Déplace l'item chez le client
                    Dim IntraItem As Ultima.ItemData = intratiledata.GetTileData(CurrentItemID)
                    Dim DefaultItem As Ultima.ItemData = DefaultTileData.GetTileData(CurrentItemID)
                    ' The move is skipped when the imported m_unknown5 is nonzero, or when both
                    ' tiledata versions have Quality 11, or both have 16.
                    If IntraItem.m_unknown5 = 0 And Not (IntraItem.m_Quality = 11 And DefaultItem.m_Quality = 11) And Not (IntraItem.m_Quality = 16 And DefaultItem.m_Quality = 16) Then
                        ' Si c'est une tuile de type nodraw, ne pas le déplacer
                        NewItemID = ArtWorkIDs(0)
                        Dim NewRadarColItemID As Integer = NewItemID + &H4000
                        ' The entry's index is rewritten so the patch now targets the new slot.
                        IntraVerdata.VerdataData(VerdataItemNumber).Index = NewItemID + &H4000
                        ' The imported tile data goes to the new slot, and the old slot gets the
                        ' default tile data back.
                        intratiledata.SetTileData(NewItemID, IntraItem)
                        intratiledata.SetTileData(CurrentItemID, DefaultItem)
                        Me.LogLine("0" & Hex(CurrentItemID) & " -> 0" & Hex(NewItemID) & " (" & IntraItem.m_Name & ")")
                        ' Taking the used ID out of the pool means no two entries move into the
                        ' same slot.
                        ArtWorkIDs.RemoveAt(0)

                        'Update la RadarCol
                        IntraRadarcol.SetColor(NewRadarColItemID, IntraRadarcol.GetColor(RealNumberID))
                        IntraRadarcol.SetColor(RealNumberID, DefaultRadarColMuls.GetColor(RealNumberID))

                        'Update le remplacer
                        StaticRemp.AddRemplacementID(CShort(CurrentItemID), CShort(NewItemID))
                    End If
                End If
            End If
        Next

        LogLine("saving RadarCol.mul...")
        IntraRadarcol.SaveAs(New System.IO.FileInfo(System.Environment.CurrentDirectory & "\Export\radarcol.mul"))

        LogLine("saving Verdata.mul...")
        IntraVerdata.SaveAs(New System.IO.FileInfo(System.Environment.CurrentDirectory & "\Export\Verdata.mul"))

        LogLine("saving TileData.mul...")
        intratiledata.SaveAs(New System.IO.FileInfo(System.Environment.CurrentDirectory & "\Export\TileData.mul"))

        LogLine("compiling new scripts...")
        ' Every mapping is applied to DispID, hex BaseID, hex ID, hex DupeItem and Dupelist of
        ' every item, in mapping order, so a chain A→B, B→C carries A to C.
        For ItemNumber As Integer = 0 To World.Items.Count - 1
            Dim currentItem As CItemDef = World.Items(ItemNumber)

            For Each remp As CStaticReplacer.CRemplacementID In StaticRemp.RemplacementIDs
                'Correct DISPID Prop
                If currentItem.DispID <> 0 Then
                    If currentItem.DispID = remp.oldID Then
                        currentItem.DispID = remp.newID
                    End If
                End If

                'Correct BaseID
                If IsHexaDecimal(currentItem.BaseID) Then
                    If HexaToNumeric(currentItem.BaseID) = remp.oldID Then
                        currentItem.BaseID = NumericToHexa(remp.newID)
                    End If
                End If

                'Correct ID
                If IsHexaDecimal(currentItem.ID) Then
                    If HexaToNumeric(currentItem.ID) = remp.oldID Then
                        currentItem.ID = NumericToHexa(remp.newID)
                    End If
                End If

                'Correct DupeItem
                If IsHexaDecimal(currentItem.DupeItem) Then
                    If HexaToNumeric(currentItem.DupeItem) = remp.oldID Then
                        currentItem.DupeItem = NumericToHexa(remp.newID)
                    End If
                End If

                'Correct Dupelist
                If Not currentItem.Dupelist Is Nothing Then
                    ' Dupelist is rewritten by regex on the hex text, so every whole old ID in the
                    ' list is replaced.
                    currentItem.Dupelist = System.Text.RegularExpressions.Regex.Replace(currentItem.Dupelist, "\b" & NumericToHexa(remp.oldID) & "\b", NumericToHexa(remp.newID), System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                End If
            Next
        Next

        LogLine("exporting new scripts...")
        ' The script files on disk get the same remapping as the items in memory; the ore and
        ' crafting exports that follow then read the remapped World.Items.
        ExportAllItems(Me.SpherePath & "\scripts", st:=StaticRemp)

        LogLine("exporting new ores items with the new configuration...")
        ExportOreItems()

        LogLine("exporting crafting...")
        ExportBlackSmithMenu()

        LogLine("saving Statics0.mul...")
        ' The statics of the imported client are rewritten with the same mappings into
        ' Export\statics0.mul.
        StaticRemp.ReplaceAllTileID(New System.IO.FileInfo(ImportedUOClient.Path.FullName & "\statics0.mul"), New System.IO.FileInfo(System.Environment.CurrentDirectory & "\Export\statics0.mul"))

        LogLine("Done !")
    End Sub

#End Region

    ''' <summary>
    ''' Leather counterpart of ExportOreItems: for each hide item, it clones every leather armor
    ''' crafted from cut hides and has Skillmake. Each clone gets a hide suffix, redirected
    ''' resources, armor raised by the hide's Defense tag, the hide color and a "Cuirs - " category.
    ''' All clones go into one script file.
    ''' </summary>
    Public Sub ExportCuirItems()
        LogLine("Exporting Items...")

        Dim cuir As ArrayList
        Dim craftingAble As New ArrayList
        Dim newItems As New ArrayList

        'Get Ore Objets
        cuir = CItemDef.GetHidesItem(Me.World.Items)

        'Get OreCraftAble Objets
        For Each item As CItemDef In World.Items
            ' Craftable sources are t_armor_leather items whose Resources mention i_hides_cut,
            ' matched case-insensitively.
            If item.IsType("t_armor_leather") Then
                If item.Resources <> "" AndAlso InStr(item.Resources, "i_hides_cut", CompareMethod.Text) <> 0 Then
                    craftingAble.Add(item)
                End If
            End If
        Next

        For hidesNumber As Integer = 0 To cuir.Count - 1
            Dim hide As CItemDef = CType(cuir(hidesNumber), CItemDef)
            Dim color As String = hide.Color
            Dim itemName As String = hide.Name
            ' Mid is 1-based, so both values drop the first seven characters: "abcdefgXYZ" gives
            ' "XYZ".
            Dim itemNameBase2 As String = Mid(hide.Name, 8, Len(hide.Name))
            Dim itemNameBase As String = Mid(hide.BaseID, 8)
            LogLine("Exporting '" & itemNameBase.ToLower & "'...")

            For itemToExportNumber As Integer = 0 To craftingAble.Count - 1
                Dim itemToExport As CItemDef = CType(craftingAble(itemToExportNumber), CItemDef)

                If itemToExport.Skillmake <> "" Then
                    Dim ItemSubsection As ItemCuirType

                    ' Get ITEMTYPE
                    Select Case itemToExport.Subsection.ToLower
                        Case "armures de cuir"
                            ItemSubsection = ItemCuirType.LEATHER_ARMOR
                        Case "armures cloutee armor"
                            ItemSubsection = ItemCuirType.STUDDED_ARMOR
                        Case "armure feminine"
                            ItemSubsection = ItemCuirType.FEMALE_ARMOR
                        Case "armures d'os"
                            ItemSubsection = ItemCuirType.OS
                        Case "casques"
                            ItemSubsection = ItemCuirType.HELMETS
                        Case "armures makadoks"
                            ' "armures makadoks" entries are classed by type, with t_armor checked
                            ' first.
                            If itemToExport.IsType("t_armor") Then
                                ItemSubsection = ItemCuirType.STUDDED_ARMOR
                            ElseIf itemToExport.IsType("t_armor_leather") Then
                                ItemSubsection = ItemCuirType.LEATHER_ARMOR
                            Else
                                Me.LogLine("ERROR : Could not find class ITEMTYPE of item " & itemToExport.BaseID & " in " & itemToExport.ScriptFile.FullPath.Name)
                            End If
                        Case Else
                            Me.LogLine("ERROR : Could not find class ITEMTYPE of item " & itemToExport.BaseID & " in " & itemToExport.ScriptFile.FullPath.Name)
                    End Select

                    Dim newItemBaseID As String = itemToExport.Defname & "_" & itemNameBase
                    Dim newItem As CItemDef

                    ' A definition already carrying the new BaseID is removed from World.Items
                    ' before the clone is made.
                    newItem = CItemDef.GetItemWithBaseID(newItemBaseID, World)
                    If Not newItem Is Nothing Then
                        World.Items.Remove(newItem)
                    End If

                    newItem = New CItemDef
                    newItem = CType(itemToExport.Clone, CItemDef)

                    newItem.Defname2 = ""
                    newItem.Defname = ""
                    ' Only hex BaseIDs are replaced by the new named BaseID; a numeric non-hex
                    ' BaseID, unlike in the ore export, keeps the cloned value.
                    If IsHexaDecimal(itemToExport.BaseID) Then
                        If itemToExport.Defname <> "" Then
                            newItem.ID = itemToExport.Defname
                        Else
                            newItem.ID = itemToExport.BaseID
                        End If
                        newItem.BaseID = newItemBaseID
                    End If
                    ' Cut hides and iron ingots in Resources are both redirected to "i_cuir_" plus
                    ' the hide suffix, case-insensitively.
                    newItem.Resources = Replace(newItem.Resources, "i_hides_cut", "i_cuir_" & itemNameBase, 1, -1, CompareMethod.Text)
                    newItem.Resources = Replace(newItem.Resources, "ingot_iron", "i_cuir_" & itemNameBase, 1, -1, CompareMethod.Text)

                    newItem.Name &= itemNameBase2
                    ' Armor is raised by adding the Defense tag rather than by scaling: armor 20
                    ' with Defense 5 gives 25. And is not short-circuited, so Armor must not be
                    ' Nothing.
                    If newItem.Armor.Trim <> "" And newItem.Armor.Trim <> "0" Then newItem.Armor = CStr(CInt(CDbl(newItem.Armor) + CInt(hide.Tag0("Defense"))))
                    ' The hide color is set on COLOR directly, without the tag step used by the
                    ' ore export.
                    If color <> "" Then
                        newItem.Color = color
                    End If
                    newItem.Category = "Cuirs - " & hide.Description
                    newItems.Add(newItem)
                End If
            Next
        Next

        'Écriture des nouveaux items
        Dim a As Integer
        a = FreeFile()
        ' Written next to the ore export file; that folder must already exist.
        FileOpen(a, System.Environment.CurrentDirectory & "\Export\Export Items Ore\Garvadex_item_misc_cuir.scp", OpenMode.Output)

        'InsertHeader
        PrintLine(a, "//****************************************************************************")
        PrintLine(a, "// Script by : Garvadex / Miratix (Example Shard) ©2001-2004")
        PrintLine(a, "// www.garvadex.net")
        PrintLine(a, "//****************************************************************************")
        PrintLine(a, "//")
        PrintLine(a, "")

        ' No IsItemOre tag is set on these clones.
        For Each item As CItemDef In newItems
            'Ecriture dans le script
            For Each line As String In item.GetScript
                PrintLine(a, line)
            Next
            PrintLine(a, "")
            PrintLine(a, "//---------------------------------")
            PrintLine(a, "")
        Next

        'InsertFooter
        PrintLine(a, "[EOF]")
        FileClose(a)
    End Sub

    ''' <summary>
    ''' For each of eight crafting skills, it filters the category tree to non-rare, named items
    ''' whose Skillmake mentions the skill. From that it writes one dialog script of three nested
    ''' menus (categories, subsections, items) and mirrors the same tree into MySQL tables that are
    ''' emptied first.
    ''' </summary>
    Public Sub ExportBlackSmithMenu()
        'exportFile
        Dim cat() As String = {"tinkering", "tailoring", "blacksmithing", "magery", "alchemy", "bowcraft", "carpentry", "cooking"}
        Dim canColor() As String = {"Bricoleur", "Couturier", "Forgeron", "Magicien", "Alchimiste", "Armes de Tir", "Charpentier", "Cuisinier"}
        Dim db As New CBaseClass
        db.CnMySQL.Open()
        Dim cmd As New Global.MySql.Data.MySqlClient.MySqlCommand
        cmd.Connection = db.CnMySQL
        ' All three tables are emptied before any skill is exported, so they hold only this run's
        ' rows afterwards.
        cmd.CommandText = "DELETE FROM craft_categories"
        cmd.ExecuteNonQuery()
        cmd.CommandText = "DELETE FROM craft_items"
        cmd.ExecuteNonQuery()
        cmd.CommandText = "DELETE FROM craft_subcategory"
        cmd.ExecuteNonQuery()

        ' Stays False in this method, so only the dtext branches below run and CategorieTab stays
        ' empty.
        Dim containResources As Boolean = False

        For skillNumber As Integer = 0 To cat.Length - 1
            Dim TheSkill As String = cat(skillNumber)
            LogLine("GetCraftableItem(" & TheSkill & ")...")
            ' The skill key is lower-cased and trimmed, and any "skill_" prefix is removed before
            ' it is used in names.
            TheSkill = TheSkill.ToLower.Trim
            TheSkill = TheSkill.Replace("skill_", "")

            Dim skillCategories As New List(Of CItemCategory)
            ' Builds a filtered copy of the category and subsection objects for this skill; the
            ' items themselves are shared with World.Items, not copied.
            For Each cati As CItemCategory In Me.categories.Categories
                Dim newCategory As New CItemCategory(cati.Name)

                For Each subsec As CItemSubsection In cati.Subsections
                    Dim newSubSec As New CItemSubsection(subsec.Name)

                    For Each it As CItemDef In subsec.Items
                        ' And evaluates every part, so CInt(Tag0("rare")) runs for every item and
                        ' throws on non-numeric text; only items with rare 0 are kept.
                        If it.Skillmake <> "" And it.Resources <> "" And CInt(it.Tag0("rare")) = 0 Then
                            If TheSkill <> "" Then
                                ' The skill key is matched as a substring anywhere in Skillmake,
                                ' case-insensitively.
                                If InStr(it.Skillmake.ToLower, TheSkill, CompareMethod.Text) <> 0 Then
                                    ' An empty name is filled from the tile's name and written
                                    ' into the shared World item, so it stays after the export;
                                    ' items whose name is still empty are left out.
                                    If it.Name = "" Then it.Name = DefaultUOClient.TileData.GetTileData(it.DispID).m_Name.Trim
                                    If it.Name.Trim <> "" Then newSubSec.Items.Add(it)
                                End If
                            Else
                                If it.Name = "" Then it.Name = DefaultUOClient.TileData.GetTileData(it.DispID).m_Name.Trim
                                If it.Name.Trim <> "" Then newSubSec.Items.Add(it)
                            End If
                        End If
                    Next

                    ' Empty subsections, and categories left with no subsections, are dropped so
                    ' no menu shows an empty page.
                    If newSubSec.Items.Count > 0 Then newCategory.Subsections.Add(newSubSec)
                Next

                If newCategory.Subsections.Count > 0 Then skillCategories.Add(newCategory)
            Next

            ' Renomme les NOM des categories MANQUANTES
            For CategoryNumber As Integer = 0 To skillCategories.Count - 1
                Dim currentCategory As CItemCategory = skillCategories.Item(CategoryNumber)

                ' An unnamed category becomes "Aucune Categorie" unless one of its subsections
                ' holds a "-". Then the text after the first "-" is used, and the last such
                ' subsection wins.
                If currentCategory.Name.Trim = "" Then
                    currentCategory.Name = "Aucune Categorie"
                    For SubSecNumber As Integer = 0 To currentCategory.Subsections.Count - 1
                        Dim currentSubSection As CItemSubsection = currentCategory.Subsections.Item(SubSecNumber)

                        If currentSubSection.Name.Trim = "" Then
                            currentSubSection.Name = "Aucune Section"
                        ElseIf InStr(currentSubSection.Name, "-", CompareMethod.Text) <> 0 Then
                            currentCategory.Name = currentSubSection.Name.Split("-"c)(1).Trim
                        End If
                    Next
                Else
                    If InStr(currentCategory.Name, "-", CompareMethod.Text) <> 0 Then
                        ' Only the piece after the first "-" is kept: "Craft - Copper" gives
                        ' "Copper", and "A - B - C" gives "B".
                        currentCategory.Name = currentCategory.Name.Split("-"c)(1).Trim
                    End If
                End If
            Next

            If TheSkill = "" Then TheSkill = "craft"

            Dim a As Integer
            a = FreeFile()
            ' File names get "_<skill>" unless the key is "craft", e.g.
            ' ..._sys_crafting_tailoring.scp in Export.
            FileOpen(a, System.Environment.CurrentDirectory & "\Export\Garvadex_sys_crafting" & IIf(TheSkill <> "craft", "_" & TheSkill, "") & ".scp", OpenMode.Output)

            'InsertHeader
            PrintLine(a, "//****************************************************************************")
            PrintLine(a, "// Script by : Garvadex / Miratix (Example Shard) ©2001-2004")
            PrintLine(a, "// www.garvadex.net")
            PrintLine(a, "//****************************************************************************")
            PrintLine(a, "//")
            PrintLine(a, "")
            ' Dialog names follow 1-based positions: d_<skill> lists categories, d_<skill>_<i> the
            ' subsections of category i, d_<skill>_<i>_<j> their items. The three passes below
            ' must walk the lists in the same order so button numbers match dialog names.
            PrintLine(a, "[Dialog d_" & TheSkill & "]")
            PrintLine(a, "20,20" & vbNewLine & "resizepic 0 0 2620 650 397" & vbNewLine & "checkertrans 5 5 640 387" & vbNewLine)
            If containResources Then
                PrintLine(a, "text " & 30 & " " & 20 & " " & 53 & " 0")
            Else
                PrintLine(a, "dtext " & 30 & " " & 20 & " " & 53 & " <serv.skill.skill_" & TheSkill & ".title>")
            End If


            ' Layout: entries step 20 down from 50. After 350 the next one starts a new column 175
            ' further over, so 16 entries (50, 70, …, 350) fit in each column.
            Dim lineCount As Integer = 30
            Dim buttonX As Integer = 50
            Dim CategorieTab As New ArrayList
            Dim i As Integer = 0

            For Each Row As CItemCategory In skillCategories
                i = i + 1
                ' The label sits 20 to the right of its button.
                PrintLine(a, "button " & lineCount & " " & buttonX & " 1209 1210 1 0 " & i)

                If containResources Then
                    PrintLine(a, "text " & lineCount + 20 & " " & buttonX & " " & 1152 & " " & i)
                    CategorieTab.Add(Row.Name)
                Else
                    PrintLine(a, "dtext " & lineCount + 20 & " " & buttonX & " " & 1152 & " " & Row.Name)
                End If

                buttonX = buttonX + 20
                If buttonX > 350 Then
                    buttonX = 50
                    lineCount = lineCount + 175
                End If
            Next

            If containResources Then
                PrintLine(a, "")
                PrintLine(a, "[Dialog d_" & TheSkill & " TEXT]")
                PrintLine(a, "<serv.skill.skill_" & TheSkill & ".title>")
                For Each s As String In CategorieTab
                    PrintLine(a, s)
                Next
            End If


            PrintLine(a, "")
            PrintLine(a, "[Dialog d_" & TheSkill & " button]")

            i = 0
            For Each row As CItemCategory In skillCategories
                i += 1
                ' Button i on the top menu opens the dialog of category i.
                PrintLine(a, "On=" & i)
                PrintLine(a, "src.sdialog d_" & TheSkill & "_" & i)
                PrintLine(a, "")
            Next

            CategorieTab.Clear()

            PrintLine(a, "//********************************************")

            i = 0
            For Each row As CItemCategory In skillCategories
                i += 1
                PrintLine(a, "")
                PrintLine(a, "[Dialog d_" & TheSkill & "_" & i & "]")
                PrintLine(a, "20,20" & vbNewLine & "resizepic 0 0 2620 650 397" & vbNewLine & "checkertrans 5 5 640 387" & vbNewLine)
                If containResources Then
                    PrintLine(a, "text " & 30 & " " & 20 & " " & 53 & " 0")
                Else
                    PrintLine(a, "dtext " & 30 & " " & 20 & " " & 53 & " " & row.Name)
                End If
                Dim j As Integer = 0

                lineCount = 30
                buttonX = 50
                For Each SousRepertoire As CItemSubsection In row.Subsections
                    j += 1
                    PrintLine(a, "button " & lineCount & " " & buttonX & " 1209 1210 1 0 " & j)
                    If containResources Then
                        PrintLine(a, "text " & lineCount + 20 & " " & buttonX & " " & 1152 & " " & j)
                        CategorieTab.Add(SousRepertoire.Name)
                    Else
                        PrintLine(a, "dtext " & lineCount + 20 & " " & buttonX & " " & 1152 & " " & SousRepertoire.Name)
                    End If

                    buttonX = buttonX + 20
                    If buttonX > 350 Then
                        buttonX = 50
                        lineCount = lineCount + 175
                    End If
                Next

                If containResources Then
                    PrintLine(a, "")
                    PrintLine(a, "[Dialog d_" & TheSkill & "_" & i & " TEXT]")
                    PrintLine(a, row.Name)
                    For Each s As String In CategorieTab
                        PrintLine(a, s)
                    Next
                End If

                PrintLine(a, "")
                PrintLine(a, "[Dialog d_" & TheSkill & "_" & i & " button]")
                j = 0
                lineCount = 30
                buttonX = 50
                ' Button 0 on a category page goes back to the top skill menu.
                PrintLine(a, "On=0")
                PrintLine(a, "src.sdialog d_" & TheSkill & "")
                PrintLine(a, "")

                For Each SousRepertoire As CItemSubsection In row.Subsections
                    j += 1
                    PrintLine(a, "On=" & j)
                    PrintLine(a, "src.sdialog d_" & TheSkill & "_" & i & "_" & j)
                    PrintLine(a, "")
                Next

                CategorieTab.Clear()
            Next

            PrintLine(a, "//********************************************")

            i = 0

            For Each row As CItemCategory In skillCategories
                ' Each category is saved before its subsections, which receive the category's ID.
                row.Save(db.CnMySQL, TheSkill)
                i = i + 1

                Dim j As Integer = 0
                For Each SousRepertoire As CItemSubsection In row.Subsections
                    j = j + 1

                    PrintLine(a, "[Dialog d_" & TheSkill & "_" & i & "_" & j & "]")
                    PrintLine(a, "20,20" & vbNewLine & "resizepic 0 0 2620 650 397" & vbNewLine & "checkertrans 5 5 640 387" & vbNewLine)
                    If containResources Then
                        PrintLine(a, "text " & 30 & " " & 20 & " " & 53 & " 0")
                    Else
                        PrintLine(a, "dtext " & 30 & " " & 20 & " " & 53 & " " & SousRepertoire.Name)
                    End If
                    lineCount = 30
                    buttonX = 50
                    SousRepertoire.Save(db.CnMySQL, row.ID)

                    Dim k As Integer = 0

                    For Each it As CItemDef In SousRepertoire.Items
                        k = k + 1

                        PrintLine(a, "button " & lineCount & " " & buttonX & " 1209 1210 1 0 " & k)
                        If containResources Then
                            ' The QVAL expression picks one of two text values depending on
                            ' canmakeskill for the item's top defname.
                            PrintLine(a, "text " & lineCount + 20 & " " & buttonX & " <QVAL <canmakeskill " & it.GetTopDefname & "> ? " & 1152 & " : " & 37 & "> " & k)
                            CategorieTab.Add(it.Name)
                        Else
                            PrintLine(a, "dtext " & lineCount + 20 & " " & buttonX & " <QVAL <canmakeskill " & it.GetTopDefname & "> ? " & 1152 & " : " & 37 & "> " & it.Name)
                        End If

                        Dim TheCurrentSkill As String = ""
                        Dim CurrentSkillAmount As Integer = 0
                        ' For each comma part that has a space, the first two words are read;
                        ' whichever is numeric is the amount ×10 and the other is the skill.
                        ' "blacksmithing 45.5, t_forge" yields blacksmithing and 455, because
                        ' "t_forge" has no space. A later matching part overrides an earlier one.
                        Dim currentSkillMake() As String = it.Skillmake.Split(","c)
                        For Each linSkillMake As String In currentSkillMake
                            Dim currentSkillLine As String = linSkillMake.Trim
                            Dim posOfSpace As Integer = currentSkillLine.IndexOf(" ")

                            If posOfSpace > 0 Then
                                Dim num1, num2 As String
                                num1 = currentSkillLine.Split(" "c)(0)
                                num2 = currentSkillLine.Split(" "c)(1)
                                If IsNumeric(num1) Then
                                    CurrentSkillAmount = CInt(CSng(num1) * 10.0F)
                                    TheCurrentSkill = num2
                                ElseIf IsNumeric(num2) Then
                                    TheCurrentSkill = num1
                                    CurrentSkillAmount = CInt(CSng(num2) * 10.0F)
                                End If
                            End If
                        Next

                        ' The item row goes to the database with its name, top defname, the skill
                        ' parsed above and that amount (0 and "" when none was found).
                        SousRepertoire.AddItem(it.Name, it.GetTopDefname, TheCurrentSkill, CurrentSkillAmount, db.CnMySQL)

                        buttonX = buttonX + 20
                        If buttonX > 350 Then
                            buttonX = 50
                            lineCount = lineCount + 175
                        End If
                    Next

                    If containResources Then
                        PrintLine(a, "")
                        PrintLine(a, "[Dialog d_" & TheSkill & "_" & i & "_" & j & " TEXT]")
                        PrintLine(a, SousRepertoire.Name)
                        For Each s As String In CategorieTab
                            PrintLine(a, s)
                        Next

                    End If

                    k = 0
                    PrintLine(a, "")

                    PrintLine(a, "[Dialog d_" & TheSkill & "_" & i & "_" & j & " button]")

                    PrintLine(a, "On=0")
                    ' Button 0 on an item page goes back to its category page.
                    PrintLine(a, "src.sdialog d_" & TheSkill & "_" & i)
                    PrintLine(a, "")

                    For Each it As CItemDef In SousRepertoire.Items
                        k = k + 1
                        PrintLine(a, "On=" & k)
                        Dim color As String = it.Color
                        Dim couleurOk As Boolean = False
                        ' Nothing and "" both count as no color. A numeric or hex color is used as
                        ' written; any other text is looked up as a defname, so "color_o_copper"
                        ' becomes that defname's value, and an unknown one becomes "".
                        If color <> Nothing Then
                            If color <> "" Then
                                couleurOk = IsNumeric(color) Or IsHexaDecimal(color)
                                If Not couleurOk Then
                                    color = GetDefnameValue(color)
                                End If
                                couleurOk = True
                            End If
                        End If
                        If Not couleurOk Then
                            ' Without a color the CraftInfo line passes 0, followed by the skill
                            ' and the two menu positions.
                            PrintLine(a, "Src.CraftInfo " & it.GetTopDefname & ", 0, " & TheSkill & "_" & i & "_" & j)
                        Else
                            PrintLine(a, "Src.CraftInfo " & it.GetTopDefname & ", " & color & ", " & TheSkill & "_" & i & "_" & j)
                        End If
                        PrintLine(a, "")
                    Next

                    CategorieTab.Clear()
                Next

            Next

            PrintLine(a, "")
            PrintLine(a, "[EOF]")
            FileClose(a)
        Next

        ' The connection opened at the start is closed only after every skill file has been
        ' written.
        db.CnMySQL.Close()
    End Sub

    Public Sub ExpandMap()
        ' Reads map0.mul from the default client's folder and writes the expanded map, index and
        ' statics into an Export folder inside that same client folder, not under the current
        ' directory.
        Dim p As New Garvadex.UltimaOnline.CMap(New System.IO.FileInfo(Me.DefaultUOClient.Path.FullName & "\map0.mul"), 0)
        p.ExpandMap(New Size(7168, 4096), New System.IO.DirectoryInfo(Me.DefaultUOClient.Path.FullName & "\Export"))
        Me.LogLine("Exportation completed on '" & Me.DefaultUOClient.Path.FullName & "\Export' (map0.mul, staidx0.mul, statics0.mul)")
    End Sub

    ''' <summary>
    ''' Fills the character tables in SQL Server: a stored procedure clears them, then the world
    ''' skills are inserted, then for each char with an account its stats, every positive skill and
    ''' every tag.
    ''' </summary>
    Public Sub CharactersReport()
        Dim cn As System.Data.SqlClient.SqlConnection = New CBaseClass().CnGarvadex
        Dim cmd As New System.Data.SqlClient.SqlCommand
        cmd.Connection = cn
        cn.Open()

        cmd.CommandType = CommandType.StoredProcedure 'Ceci fait la différence
        ' The clear runs as a stored procedure; the command is switched to Text for the inserts
        ' that follow.
        cmd.CommandText = "ps_cleartables"
        cmd.ExecuteNonQuery()

        cmd.CommandText = "INSERT INTO [WorldSkill] (ID, [Key], Title) VALUES (@ID, @Key, @Title)"
        cmd.CommandType = CommandType.Text
        ' The parameters are created once with DBNull and then reused by position, so their order
        ' of addition sets indices 0 to 2.
        cmd.Parameters.AddWithValue("@ID", DBNull.Value)
        cmd.Parameters.AddWithValue("@Key", DBNull.Value)
        cmd.Parameters.AddWithValue("@Title", DBNull.Value)

        For Each sk As CSkill In Me.World.Skills.Skills
            ' BaseID must be numeric text, or CInt throws and stops the report.
            cmd.Parameters(0).Value = CInt(sk.BaseID)
            cmd.Parameters(1).Value = sk.Key
            cmd.Parameters(2).Value = sk.Title
            cmd.ExecuteNonQuery()
        Next

        For Each c As CWorldChar In Me.World.WorldChar
            ' Chars with an empty account are skipped.
            If c.Account <> "" Then
                cmd.CommandText = "INSERT INTO [WORLDCHAR] (UID, Account, Color, P, Title, OStr, Oint, ODex, Str, [Int], Dex, Name, Race) VALUES (@UID, @Account, @Color, @P, @Title, @Ostr, @OInt, @ODex, @Str, @Int, @Dex, @Name, @Race)"
                cmd.Parameters.Clear()
                cmd.Parameters.AddWithValue("@UID", c.Serial)
                cmd.Parameters.AddWithValue("@Account", c.Account)
                ' Joining with "" turns a Nothing value into "", so AddWithValue is never handed
                ' Nothing for these text columns.
                cmd.Parameters.AddWithValue("@Color", "" & c.Color)
                cmd.Parameters.AddWithValue("@P", c.P.ToString)
                cmd.Parameters.AddWithValue("@Title", "" & c.Title)
                cmd.Parameters.AddWithValue("@Ostr", CInt(c.OStr))
                cmd.Parameters.AddWithValue("@OInt", CInt(c.OInt))
                cmd.Parameters.AddWithValue("@ODex", CInt(c.ODex))
                ' Effective stats are base plus modifier: OStr 60 with ModStr 5 stores 65.
                cmd.Parameters.AddWithValue("@Str", CInt(c.OStr + c.ModStr))
                cmd.Parameters.AddWithValue("@Int", CInt(c.OInt + c.ModInt))
                cmd.Parameters.AddWithValue("@Dex", CInt(c.ODex + c.ModDex))
                cmd.Parameters.AddWithValue("@Name", "" & c.Name)
                cmd.Parameters.AddWithValue("@Race", "" & c.Tag("race"))
                cmd.ExecuteNonQuery()

                cmd.Parameters.Clear()

                ' Skill indices 0 to 54 are read, so c.Skills must have at least 55 entries; only
                ' values above 0 get a row.
                For i As Integer = 0 To 54
                    If c.Skills(i) > 0 Then
                        cmd.CommandText = "INSERT INTO WorldCharSkill (UID,SkillID,SkillValue) VALUES (@UID, @SkillID, @SkillValue)"
                        cmd.Parameters.Clear()
                        cmd.Parameters.AddWithValue("@UID", c.Serial)
                        cmd.Parameters.AddWithValue("@SkillID", i)
                        cmd.Parameters.AddWithValue("@SkillValue", c.Skills(i))
                        cmd.ExecuteNonQuery()
                    End If
                Next

                cmd.Parameters.Clear()
                ' The tag insert reuses positional parameters in the same way as the skill insert
                ' above.
                cmd.CommandText = "INSERT INTO WorldTag (UID, TagName, TagValue) VALUES (@UID, @TagName, @TagValue)"
                cmd.Parameters.AddWithValue("@UID", DBNull.Value)
                cmd.Parameters.AddWithValue("@TagName", DBNull.Value)
                cmd.Parameters.AddWithValue("@TagValue", DBNull.Value)

                For Each tag As CTag In c.Tags
                    cmd.Parameters(0).Value = c.Serial
                    cmd.Parameters(1).Value = tag.Name
                    ' Tag values in hex are stored as their numeric value, and all other tags as
                    ' text.
                    If IsHexaDecimal(tag.Value) Then
                        cmd.Parameters(2).Value = HexaToNumeric(tag.Value)
                    Else
                        cmd.Parameters(2).Value = tag.Value
                    End If

                    cmd.ExecuteNonQuery()
                Next
            End If
        Next

        cn.Close()
    End Sub

    ''' <summary>
    ''' Relays the world's log messages into LogEvent.
    ''' </summary>
    Private Sub World_LogEvent(ByVal message As String) Handles World.LogEvent
        LogLine(message)
    End Sub

    ''' <summary>
    ''' Relays the default client's messages into LogEvent.
    ''' </summary>
    Private Sub DefaultUOClient_Message(ByVal sender As Object, ByVal e As CUltimaOnlineClient.ClientMessageEventArgs) Handles DefaultUOClient.Message
        LogLine(e.Message)
    End Sub
End Class
End Namespace
