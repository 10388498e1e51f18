' Loads a server configuration, map data caches and a tree of .scp script files into a CWorld,
' tidies and initialises them, then waits for console commands. The constructor runs every step in
' a fixed order: configuration (which sets SpherePath), caches from the Import folder, scripts,
' cleanup, item and char initialisation, categories, accounts, and finally the command loop, which
' does not return. Each command drives exporters that read World.Items, World.Chars,
' World.DefNames and the caches. They write .scp, .html and .mul files under Export, or rows to a
' SQL Server database. Defnames read through GetDefnameValue act as switches for several
' exporters, such as def_StackAt100, def_IndexCraft and def_UseQVAL.
Imports System
Imports System.Text
Imports System.Drawing
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports MySql.Data.MySqlClient
Imports DoppelGangerClass.CServer

Public Class CServer
    Inherits CScriptObj

    ''' <summary>
    ''' Empty until LoadConfIni reads a SPHEREPATH line; script loading, account loading,
    ''' CompileScript and the verdata export all build their paths by appending to it.
    ''' </summary>
    Private xSpherePath As String
    Private xServerName As String

    ''' <summary>
    ''' Declared with an upper bound of -1, so the array starts empty and UBound already works on
    ''' the first AddFunction call.
    ''' </summary>
    Public Functions(-1) As CFunction
    Public Event LogEvent(ByVal message As String)
    ''' <summary>
    ''' One CScriptFile per .scp file loaded by LoadFiles, in the order the folders were walked.
    ''' </summary>
    Public ScpFiles As New ArrayList
    ''' <summary>
    ''' Created by its field initialiser, which runs before the constructor body, so LoadFiles can
    ''' already hand World to each CScriptFile. WithEvents lets World_LogEvent receive the world's
    ''' LogEvent messages.
    ''' </summary>
    Public WithEvents World As New CWorld(6144, 4096, Me)
    ''' <summary>
    ''' The four caches below are filled once in the constructor from the Import folder;
    ''' ExportBlackSmithMenu later swaps cache_Tiledata for a fresh CTileDataInfo each time it runs,
    ''' so later readers see that instance.
    ''' </summary>
    Public cache_Artwork As CArtWork
    Public cache_Verdata As CVerdata
    Public cache_Tiledata As CTileDataInfo
    Public cache_RacarCol As CRadarCol
    Public Accounts() As CAccount
    ''' <summary>
    ''' Filled from World.Items by CItemGroup.RebuildCategories during startup; ExportBlackSmithMenu
    ''' builds its menus only from this structure, so items removed from or never added to
    ''' World.Items afterwards do not change it.
    ''' </summary>
    Public categories As New CItemGroup()

    ''' <summary>
    ''' Shared cache behind PathUO, shared by every CServer in the process.
    ''' </summary>
    Private Shared xPathUO As String
    ''' <summary>
    ''' Used by ExportCuirItems to classify each leather piece by the text of its subsection.
    ''' </summary>
    Private Enum ItemCuirType
        LEATHER_ARMOR = 1
        STUDDED_ARMOR = 2
        FEMALE_ARMOR = 3
        OS = 4
        HELMETS = 5
    End Enum

    Public ReadOnly Property SpherePath() As String
        Get
            Return xSpherePath
        End Get
    End Property

    Public ReadOnly Property ServerName() As String
        Get
            Return xServerName
        End Get
    End Property

    ''' <summary>
    ''' ReDim Preserve copies the array into one that is a slot longer, so adding n functions costs
    ''' on the order of n² element copies; the new function always lands in the last slot. Duplicate
    ''' names are kept, and GetFunction returns the earliest.
    ''' </summary>
    Public Sub AddFunction(ByVal f As CFunction)
        ReDim Preserve Me.Functions(UBound(Me.Functions) + 1)
        Me.Functions(UBound(Me.Functions)) = f
    End Sub

    ''' <summary>
    ''' Reads the file line by line through the legacy FreeFile/FileOpen API. Each line is trimmed,
    ''' stripped of comments and split by CNameValue, then its name is matched without regard to
    ''' case. A key that appears twice keeps the later value. Any other name is only reported on the
    ''' console. A missing file makes FileOpen throw, which aborts the constructor before any cache
    ''' or script is loaded.
    ''' </summary>
    Public Sub LoadConfIni(ByVal FilePath As String)
        Dim content, parsed_content As String
        Dim fileNumber As Integer
        Dim current_sphere_line As CNameValue

        fileNumber = FreeFile()
        FileOpen(fileNumber, FilePath, OpenMode.Input)
        While Not (EOF(fileNumber))

            content = LineInput(fileNumber)
            content = content.Trim
            parsed_content = CScriptObj.RemoveComments(content)

            current_sphere_line = New CNameValue(parsed_content) 'break the name & value
            Select Case current_sphere_line.Name.ToUpper

                Case "SPHEREPATH"
                    xSpherePath = current_sphere_line.Value

                Case "SERVERNAME"
                    xServerName = current_sphere_line.Value

                Case Else
                    Console.WriteLine("Unknown line -> '" & parsed_content & "'")
            End Select
        End While
        FileClose(fileNumber)
    End Sub

    ''' <summary>
    ''' Computed on first access and kept in the shared field. The cache test is for an empty
    ''' string, so if GetUODir itself yields an empty string the registry is read again on every
    ''' access.
    ''' </summary>
    Public Shared ReadOnly Property PathUO() As String
        Get
            If xPathUO = "" Then xPathUO = GetUODir()
            Return xPathUO
        End Get
    End Property

    ''' <summary>
    ''' Opens the LocalMachine registry key read-only. The hard-coded path is used both when the key
    ''' is absent and as the default for GetValue when the value is absent.
    ''' </summary>
    Public Shared Function GetUODir() As String
        Dim path As String
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Origin Worlds Online\Ultima Online\1.0", False)
        path = "C:\Ultima Online 2d\uo.exe"
        If key IsNot Nothing Then path = CStr(key.GetValue("StartExePath", path))
        ' The last 7 characters ("\uo.exe") of StartExePath are dropped. The fallback, used when
        ' the key or the value is absent, has them too.
        If path <> "" Then path = Left(path, Len(path) - 7)
        Return path
    End Function

    ''' <summary>
    ''' Linear scan of World.DefNames that returns the first match. Only the argument is lowered;
    ''' stored names are compared as they are, so only defnames whose Name is already lower case can
    ''' match. No match gives an empty string, and every caller that passes the result to CInt then
    ''' throws InvalidCastException, so such defnames must exist.
    ''' </summary>
    Public Function GetDefnameValue(ByVal Name As String) As String
        Name = Name.ToLower

        Dim defname As CDefname
        For Each defname In World.DefNames
            If defname.Name = Name Then Return defname.Value
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Returns the first template whose Defname, Defname2 or BaseID equals the lowered ID, or
    ''' Nothing. As in GetDefnameValue, the stored values are not lowered, so a match needs them in
    ''' lower case.
    ''' </summary>
    Public Function GetTemplate(ByVal TemplateID As String) As CItemTemplate
        TemplateID = TemplateID.ToLower

        Dim template As CItemTemplate
        For Each template In World.ItemsTemplate
            Select Case TemplateID
                Case template.Defname, template.Defname2, template.BaseID
                    Return template
            End Select
        Next
        Return Nothing
    End Function


    ''' <summary>
    ''' Performs the whole startup and then calls Listen. The constructor therefore ends only when
    ''' the X command exits the process or an exception escapes.
    ''' </summary>
    Public Sub New(ByVal ConfigPath As String)

        Dim f As CItemDef
        Dim Chardef As CChardef
        Dim Asm As System.Reflection.Assembly = System.Reflection.Assembly.GetEntryAssembly
        Dim Vers As Version = Asm.GetName.Version
        Console.WriteLine("Doppelganger Version " & Vers.Major & "." & Vers.Minor & "." & Vers.Build & ", Build " & Vers.Revision & " [WIN32] by www.shard.example")
        Console.WriteLine("Started at " & Date.Now.ToString)
        Console.WriteLine("")

        ' CHARGEMENT DE LA CONFIGURATION
        LoadConfIni(ConfigPath)

        ' These caches are read from Import under the current directory, not under SpherePath, so
        ' the tool must be started from the folder that holds Import.
        Console.WriteLine("Cache artworks...")
        cache_Artwork = New CArtWork

        Console.WriteLine("Cache verdata...")
        cache_Verdata = New CVerdata(Environment.CurrentDirectory & "\Import\VerData.Mul")

        Console.WriteLine("Cache TileData...")
        cache_Tiledata = New CTileDataInfo(Environment.CurrentDirectory & "\Import\TileData.Mul")

        Console.WriteLine("Cache RadarCol...")
        cache_RacarCol = New CRadarCol(Environment.CurrentDirectory & "\Import\Radarcol.Mul")

        ' Only missing-folder and missing-file errors are caught. Startup then goes on with
        ' whatever scripts were loaded before the error, possibly none, and any other exception
        ' leaves the constructor.
        Try
            ' LOADING SCRIPTS
            Dim scriptsDirectory As New DirectoryInfo(SpherePath + "\scripts")
            Me.LoadFiles(scriptsDirectory)

        Catch dnf As DirectoryNotFoundException
            Console.WriteLine("Erreur de chargement des scripts -> Répertoire non trouvé (SPHEREPATH=" & SpherePath & "\scripts)")
        Catch fnf As FileNotFoundException
            Console.WriteLine("Erreur de chargement des scripts -> Fichier non trouvé (SPHEREPATH=" & SpherePath & "\scripts)")
        End Try



        Console.WriteLine("Garbage Collector...")
        ' Cleanup runs before the initialisation loops below, so they and every exporter see
        ' trimmed defnames and events without trailing blank lines.
        scpGarbageCollector()

        Console.WriteLine("Analysing ItemDispID...")
        ' Every item and then every char is initialised once here; the exporters that read DispID
        ' and the other derived fields run only later, from Listen.
        For Each f In World.Items
            f.InitializeItem()
        Next

        For Each Chardef In World.Chars
            Chardef.InitializeID()
        Next

        Console.WriteLine("Building Categories...")
        ' Categories are built after initialisation, and only once; nothing else in this class
        ' calls RebuildCategories again.
        CItemGroup.RebuildCategories(Me.categories, Me.World.Items)

        Console.WriteLine("")
        Console.WriteLine("Loading Account...")
        ' Loaded from a fixed file under SpherePath; the result is only stored here and is not
        ' read again in this class.
        Me.Accounts = CAccountMgr.GetAccounts(Me.SpherePath & "\accounts\sphereaccu.scp")

        Console.WriteLine("")
        ' In Visual Basic + binds tighter than &, so the two counts are added before the text is
        ' joined: 10 chars and 25 items print as "35 Objects accounted for".
        Console.WriteLine(Me.World.WorldChar.Count + Me.World.WorldItem.Count & " Objects accounted for")

        Console.WriteLine("Server started on '" & Environment.MachineName & "'")

        Console.WriteLine("Startup complete. items=" & World.Items.Count & ", chars=" & World.Chars.Count & ", function=" & Functions.Length & ", defname=" & Me.World.DefNames.Count _
                          & ", area=" & World.Areas.Count & ", skillmenu=" & World.SkillMenus.Count & ", template=" & World.ItemsTemplate.Count _
                          & ", worlditem=" & World.WorldItem.Count & ", worldchar=" & World.WorldChar.Count)
        Console.WriteLine("Press '?' for console commands")
        ' Forces a collection once loading is done and before the command loop starts.
        System.GC.Collect()

        Listen()

    End Sub

    ''' <summary>
    ''' Case-insensitive on both sides; the first function with a matching name wins, and Nothing
    ''' means no match.
    ''' </summary>
    Public Function GetFunction(ByVal functionname As String) As CFunction
        functionname = functionname.ToLower

        Dim func As CFunction
        For Each func In Me.Functions
            If func.Name.ToLower = functionname Then Return func
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Echoes each line of the named function to the console after tabs become spaces, comments are
    ''' removed and the text is trimmed; lines left empty are not printed.
    ''' </summary>
    Public Sub ExecuteFunction(ByVal functionname As String)
        Dim func As CFunction
        Dim sCmds As String

        func = GetFunction(functionname)
        If Not func Is Nothing Then

            Dim cmdd As String
            For Each cmdd In func.Lines

                sCmds = cmdd.Replace(vbTab, " ")
                sCmds = CScriptObj.RemoveComments(sCmds).Trim

                If sCmds <> "" Then Console.WriteLine(" >> " & sCmds)

            Next
        Else
            Console.WriteLine("ERROR : unknown function -> '" & functionname)
        End If
    End Sub

    ''' <summary>
    ''' Handles one command per input line until X calls Environment.Exit. The line is trimmed and
    ''' lowered before CNameValue splits it, so command names and arguments such as a defname arrive
    ''' in lower case. "done !" is printed after every line, whether it was recognised or not.
    ''' </summary>
    Private Sub Listen()
        Dim done As Boolean = False

        While Not done
            Dim cmd As String

            ' ReadLine returns Nothing once standard input is closed, and the Trim call then
            ' throws, which ends the loop and the constructor.
            cmd = Console.ReadLine
            cmd = cmd.Trim.ToLower
            Dim cmdsdsd As New CScriptObj.CNameValue(cmd)


            Select Case cmdsdsd.Name.ToLower

                Case "?"
                    Console.WriteLine("Available Commands:")
                    Console.WriteLine("# = Export Leather / Ore Items + Craft Menu")
                    Console.WriteLine("R = Replace statics on map")
                    Console.WriteLine("C = CharactersReport()")
                    Console.WriteLine("CompileScripts = Compile Script")
                    Console.WriteLine("FacultesReport = HTML Report of Faculties")
                    Console.WriteLine("I = Export Verdata/Tiledata/Radarcol/Scripts to New IDs")
                    Console.WriteLine("T = Template Report")
                    Console.WriteLine("ExportSkillClass = Export SkillClass")
                    Console.WriteLine("GetDefnameVal [Name] = Get the defname value of the Defname in parameter.")
                    Console.WriteLine("X = Close Server")
                    Console.WriteLine("showcmd = Show All Functions")

                Case "exportskillclass"
                    CSkillClass.ExportSkillClass(Me.World.SkillClass)

                Case "facultesreport"
                    Me.FacultesReport()


                Case "showcmd"
                    CFunction.ShowFunctions(Me.Functions)

                Case "compilescripts"
                    Me.CompileScript(Me.SpherePath)

                ' Runs the full export chain in this order. ExportOreItems and ExportCuirItems
                ' write their own files but never add the generated items to World.Items or to
                ' categories, so the crafting menus exported next list only items that were loaded
                ' from scripts.
                Case "#"
                    Console.WriteLine("Executing ExportOreItems()")
                    Me.ExportOreItems()


                    Console.WriteLine("Executing ExportCuirItems()")
                    Me.ExportCuirItems()


                    ' A value after the command, found in ARGS, limits the menu export to that one
                    ' skill; otherwise the eight skills below are exported, each into its own
                    ' file.
                    If cmdsdsd.ARGS <> "" Then
                        Console.WriteLine("ExportBlackSmithMenu('" & cmdsdsd.ARGS & "')...")
                        Me.ExportBlackSmithMenu(cmdsdsd.ARGS)
                    Else
                        Console.WriteLine("ExportBlackSmithMenu()...")
                        Me.ExportBlackSmithMenu("tinkering")
                        Me.ExportBlackSmithMenu("tailoring")
                        Me.ExportBlackSmithMenu("blacksmithing")
                        Me.ExportBlackSmithMenu("magery")
                        Me.ExportBlackSmithMenu("alchemy")
                        Me.ExportBlackSmithMenu("bowcraft")
                        Me.ExportBlackSmithMenu("carpentry")
                        Me.ExportBlackSmithMenu("cooking")
                    End If

                    Console.WriteLine("Exporting Axis Scripts...")
                    Me.ExportAxisScripts()

                    Console.WriteLine("Exporting HTML Report...")
                    Me.HTML_Report_ItemAndChar()


                Case "i"
                    Me.InitVerdataExport()

                Case "c"
                    Me.CharactersReport()

                Case "t"
                    Me.TemplateReport()

                Case "r"
                    Me.ReplaceStatics()


                Case "x"
                    Environment.Exit(0)

                Case "test"
                    Me.ResourcesReport()


                Case Else

                    ' getdefnameval is matched here rather than as its own Case. Any other unknown
                    ' command reaches this branch and does nothing. The defname name is read from
                    ' Value, and arrives already lowered.
                    If cmdsdsd.Name.ToLower = "getdefnameval" Then

                        Dim retour As String = Me.GetDefnameValue(cmdsdsd.Value)

                        If retour <> "" Then
                            Console.WriteLine("value -> '" & retour & "'")
                        Else
                            Console.WriteLine("Cannot find DEFNAME '" & cmdsdsd.Value & "'")
                        End If
                    End If

            End Select

            Console.WriteLine("done !")
        End While

    End Sub

    ''' <summary>
    ''' Writes ITEMDEF, CHARDEF and AREADEF sections and one defname block to Export/AxisCats.scp.
    ''' Items are written only when they have both a category and a subsection, or a DupeItem. Every
    ''' char and every area is written.
    ''' </summary>
    Private Sub ExportAxisScripts()
        Dim fileNumber As Integer
        fileNumber = FreeFile()

        FileOpen(fileNumber, Environment.CurrentDirectory & "/Export/AxisCats.scp", OpenMode.Output)


        Dim itm As CItemDef
        Dim k As CItemDef
        For Each itm In Me.World.Items

            ' And and Or evaluate every operand. The test passes for an item with both Category
            ' and Subsection set, or for any item that has a DupeItem.
            If (itm.Category <> "" And itm.Subsection <> "") Or (itm.DupeItem <> "") Then
                PrintLine(fileNumber, "[ITEMDEF " & itm.BaseID & "]")

                If itm.Name <> "" Then
                    PrintLine(fileNumber, "NAME=" & itm.Name)
                End If

                ' ID is only tested for presence; the value written is DispID converted to hex,
                ' not ID itself.
                If itm.ID <> "" Then
                    PrintLine(fileNumber, "ID=" & CScriptObj.NumericToHexa(itm.DispID))
                End If

                ' A dupe item that lacks any one of Category, Description or Subsection takes all
                ' three from the item it duplicates. If that item cannot be found, an error is
                ' printed and the section gets no CATEGORY, SUBSECTION or DESCRIPTION lines.
                If itm.DupeItem <> "" Then
                    If itm.Category = "" Or itm.Description = "" Or itm.Subsection = "" Then
                        k = CItemDef.GetItem(itm.DupeItem, Me.World)
                        If k Is Nothing Then
                            Console.WriteLine("ERROR: in GetItem('" & itm.DupeItem & "'), ItemSource(BaseID='" & itm.BaseID & "',ScpFile='" & itm.ScriptFile.FullPath.Name & ",Name='" & itm.Name & "')")
                        Else
                            PrintLine(fileNumber, "CATEGORY=" & k.Category)
                            PrintLine(fileNumber, "SUBSECTION=" & k.Subsection)
                            ' DESCRIPTION is written only when the source has a Description, but
                            ' its Name is preferred as the value: Name "x" with Description "y"
                            ' gives DESCRIPTION=x.
                            If k.Description <> "" Then
                                If k.Name <> "" Then
                                    PrintLine(fileNumber, "DESCRIPTION=" & k.Name)
                                Else
                                    PrintLine(fileNumber, "DESCRIPTION=" & k.Description)
                                End If
                            End If
                        End If
                    Else
                        PrintLine(fileNumber, "CATEGORY=" & itm.Category)
                        PrintLine(fileNumber, "SUBSECTION=" & itm.Subsection)
                        If itm.Description <> "" Then
                            If itm.Name <> "" Then
                                PrintLine(fileNumber, "DESCRIPTION=" & itm.Name)
                            Else
                                PrintLine(fileNumber, "DESCRIPTION=" & itm.Description)
                            End If
                        End If
                    End If

                Else
                    PrintLine(fileNumber, "CATEGORY=" & itm.Category)
                    PrintLine(fileNumber, "SUBSECTION=" & itm.Subsection)
                    If itm.Description <> "" Then
                        If itm.Name <> "" Then
                            PrintLine(fileNumber, "DESCRIPTION=" & itm.Name)
                        Else
                            PrintLine(fileNumber, "DESCRIPTION=" & itm.Description)
                        End If
                    End If

                End If

                ' For strings, Visual Basic compares Nothing as an empty string, so this skips
                ' colors that are unset as well as colors that are empty.
                If itm.Color <> Nothing Then
                    PrintLine(fileNumber, "COLOR=" & itm.Color)
                End If


                If itm.DupeItem <> "" Then
                    PrintLine(fileNumber, "DUPEITEM=" & itm.DupeItem)
                End If

                If itm.Dupelist <> "" Then
                    PrintLine(fileNumber, "DUPELIST=" & itm.Dupelist)
                End If

                PrintLine(fileNumber, "")
            End If
        Next

        Dim chr As CChardef
        For Each chr In Me.World.Chars
            PrintLine(fileNumber, "[CHARDEF " & chr.BaseID & "]")

            If chr.Name <> "" Then
                PrintLine(fileNumber, "NAME=" & chr.Name)
            End If

            If chr.ID <> "" Then
                PrintLine(fileNumber, "ID=" & chr.ID)
            End If

            ' Unlike items, a char gets CATEGORY and SUBSECTION only as a pair, and is still
            ' written without them.
            If chr.Category <> "" And chr.Subsection <> "" Then
                PrintLine(fileNumber, "CATEGORY=" & chr.Category)
                PrintLine(fileNumber, "SUBSECTION=" & chr.Subsection)
            End If

            If chr.Description <> "" Then
                PrintLine(fileNumber, "DESCRIPTION=" & chr.Description)
            End If

            If chr.Color <> Nothing Then
                PrintLine(fileNumber, "COLOR=" & chr.Color)
            End If
            PrintLine(fileNumber, "")

        Next


        Dim area As CAreaDef
        For Each area In Me.World.Areas
            PrintLine(fileNumber, "[AREADEF " & area.BaseID & "]")

            If area.Name <> "" Then
                PrintLine(fileNumber, "NAME=" & area.Name)
            End If

            ' The point is written as X,Y,Z,Map in that order.
            If area.P IsNot Nothing Then
                PrintLine(fileNumber, "P=" & area.P.X & "," & area.P.Y & "," & area.P.Z & "," & area.P.Map)
            End If

            If area.Group <> "" Then
                PrintLine(fileNumber, "GROUP=" & area.Group)
            End If

            PrintLine(fileNumber, "")
        Next

        'DEFNAMES POUR AXISCATS
        PrintLine(fileNumber, "[DEFNAME AXISCATS_DEFS]")
        Dim def As CDefname
        For Each def In World.DefNames
            ' InStr returns a 1-based position and any non-zero position counts as True, so every
            ' defname whose name contains color_ anywhere is exported, its name in upper case and
            ' a tab before the value.
            If InStr(def.Name, "color_") Then
                PrintLine(fileNumber, (def.Name.ToUpper & vbTab) & def.Value)
            End If

        Next

        PrintLine(fileNumber, "")

        FileClose(fileNumber)
    End Sub

    ''' <summary>
    ''' Walks the buy and sell entries of every template that has any, and prints the entries that
    ''' resolve neither to an item nor, through a defname, to a template. An entry that resolves to
    ''' an item prints nothing. An entry whose ID has no defname at all is printed with an empty
    ''' DEFNAME.
    ''' </summary>
    Public Sub TemplateReport()
        Dim k As String
        Dim template As CItemTemplate
        Dim varray As CItemTemplateItem
        Dim it As CItemDef
        Dim tmp As CItemTemplate
        Dim item As CItemTemplateItem

        Dim vvv As CItemTemplateItem
        Dim ittt As CItemDef
        Dim tmp2 As CItemTemplate
        Dim item2 As CItemTemplateItem

        For Each template In Me.World.ItemsTemplate
            If template.BuyItems.Count > 0 Or template.SellItems.Count > 0 Then

                For Each varray In template.BuyItems
                    it = CItemDef.GetItem(varray.ItemID, World)
                    If it Is Nothing Then
                        k = Me.GetDefnameValue(varray.ItemID)
                        If k <> "" Then
                            ' The template lookup uses the entry's own ItemID, not the defname
                            ' value k that was found for it.
                            tmp = Me.GetTemplate(varray.ItemID)
                            If tmp Is Nothing Then
                                Console.WriteLine("GetItem(" & varray.ItemID & ")" & " in " & template.GetTopDefname & IIf(template.Name = "", " ", " '" & template.Name & "'") & ", SCP=" & template.ScriptFile.FullPath.Name)
                            Else
                                For Each item In tmp.BuyItems
                                Next
                            End If
                        Else
                            Console.WriteLine("GetItem(" & varray.ItemID & ")" & " DEFNAME='" & k & "'" & " in " & template.GetTopDefname & IIf(template.Name = "", " ", " '" & template.Name & "'") & ", SCP=" & template.ScriptFile.FullPath.Name)
                        End If
                    Else

                    End If
                Next

                For Each vvv In template.SellItems
                    ittt = CItemDef.GetItem(vvv.ItemID, World)
                    If ittt Is Nothing Then
                        k = Me.GetDefnameValue(vvv.ItemID)
                        If k <> "" Then
                            tmp2 = Me.GetTemplate(vvv.ItemID)
                            If tmp2 Is Nothing Then
                                Console.WriteLine("GetItem(" & vvv.ItemID & ")" & " in " & template.GetTopDefname & IIf(template.Name = "", " ", " '" & template.Name & "'") & ", SCP=" & template.ScriptFile.FullPath.Name)
                            Else
                                For Each item2 In tmp2.SellItems

                                Next

                            End If
                        Else
                            Console.WriteLine("GetItem(" & vvv.ItemID & ")" & " DEFNAME='" & k & "'" & " in " & template.GetTopDefname & IIf(template.Name = "", " ", " '" & template.Name & "'") & ", SCP=" & template.ScriptFile.FullPath.Name)
                        End If
                    Else

                    End If
                Next
            End If
        Next
    End Sub


    ''' <summary>
    ''' For each ingot type whose cleaned name is not fer, clones every craftable, non-rare wearable
    ''' that is made from ingot_fer or ingot_iron. In each clone the resources point at the new
    ''' ingot, and the skill requirement, armor and damage are scaled by the ingot's Defense tag.
    ''' All clones are written as sections of one .scp file under Export Items Ore.
    ''' </summary>
    Private Sub ExportOreItems()
        Dim TauxIR As Single

        Dim fileNumber2 As Integer
        Console.WriteLine("Exporting Items...")

        Dim i, k2 As Integer
        Dim ICArmor, ICWeapon As ArrayList
        ICArmor = New ArrayList
        ICWeapon = New ArrayList
        Dim OreItem As New ArrayList

        ' ICArmor gets the t_ingot items and ICWeapon every wearable item; both are fixed before
        ' any clone is made.
        For Each CurrentItem As CItemDef In Me.World.Items
            If CurrentItem.IsType("t_ingot") Then ICArmor.Add(CurrentItem)
        Next

        For Each CurrentItem As CItemDef In Me.World.Items
            If CurrentItem.IsWearable Then ICWeapon.Add(CurrentItem)
        Next

        For i = 0 To ICArmor.Count - 1
            Dim Mineraux As CItemDef = ICArmor.Item(i)



            Dim BaseIDClean As String = Mineraux.BaseID
            ' CompareMethod.Text makes the removal case-insensitive and every occurrence of the
            ' marker is removed; the rest of the ingot name is appended to each clone's name.
            Dim NameLingot As String = Replace(Mineraux.Name, "Lingot%s%", "", 1, -1, CompareMethod.Text)
            Dim nameCleaner As String = LastNameOfLine(Mineraux.Name).Trim.ToLower
            Dim color As String = Mineraux.Color
            ' Reduces the ingot BaseID to its suffix, e.g. i_ingot_abc becomes abc. The suffix
            ' then feeds the new BaseID, the resource name, the event name and the color tag.
            BaseIDClean = BaseIDClean.Replace("i_ingot_", "")

            If nameCleaner.ToLower <> "fer" Then

                System.Console.WriteLine("Exporting '" & BaseIDClean.ToLower & "'...")

                For k2 = 0 To ICWeapon.Count - 1
                    Dim Piece As CItemDef = ICWeapon.Item(k2)

                    ' InStr gives positions and Or combines them bitwise, so the first part is
                    ' non-zero when either ingot name occurs in Resources. CInt of the Rare tag
                    ' throws InvalidCastException when the tag text is not numeric.
                    If (InStr(Piece.Resources, "ingot_fer", CompareMethod.Binary) Or InStr(Piece.Resources, "ingot_iron", CompareMethod.Binary)) And Piece.Skillmake <> "" And CInt(Piece.Tag0("Rare")) = 0 Then

                        'CREATION MINERAUX
                        Dim BaseIDPerso As String
                        Dim ItemCustom As CItemDef
                        ' For example, Defname i_sword with suffix abc gives i_sword_abc; it
                        ' becomes the clone's BaseID only when the source BaseID is numeric or
                        ' hex.
                        BaseIDPerso = Piece.Defname & "_" & BaseIDClean.ToLower

                        ' REMOVING IF ALREADY EXIST
                        ItemCustom = CItemDef.GetItemWithBaseID(BaseIDPerso, World)
                        ' Only World.Items changes here. The clone built below goes only into
                        ' OreItem, so after this export the earlier definition no longer exists in
                        ' memory.
                        If Not ItemCustom Is Nothing Then
                            World.Items.Remove(ItemCustom)
                        End If

                        ItemCustom = New CItemDef
                        'creating additional properties of my items
                        ItemCustom = Piece.Clone


                        ' Both defnames are cleared so the clone does not carry the source's
                        ' names.
                        ItemCustom.Defname2 = ""
                        ItemCustom.Defname = ""
                        ' A numeric or hex source BaseID gives the clone the new textual BaseID,
                        ' and its ID points at the source: the source Defname when it has one,
                        ' else its BaseID. A textual source BaseID is kept on the clone, and ID is
                        ' set to that same text.
                        If IsHexaDecimal(Piece.BaseID) Or IsNumeric(Piece.BaseID) Then
                            If Not Piece.Defname Is Nothing Then
                                If Piece.Defname <> "" Then
                                    ItemCustom.ID = Piece.Defname
                                Else
                                    ItemCustom.ID = Piece.BaseID
                                End If
                            Else
                                ItemCustom.ID = Piece.BaseID
                            End If
                            ItemCustom.BaseID = BaseIDPerso
                        Else
                            ItemCustom.ID = Piece.BaseID

                        End If

                        ' Both replacements ignore case and change every occurrence, so either
                        ' iron spelling ends up as ingot_ plus the suffix.
                        ItemCustom.Resources = Replace(ItemCustom.Resources, "ingot_fer", "ingot_" & BaseIDClean.ToLower, 1, -1, CompareMethod.Text)
                        ItemCustom.Resources = Replace(ItemCustom.Resources, "ingot_iron", "ingot_" & BaseIDClean.ToLower, 1, -1, CompareMethod.Text)
                        Dim xs As String
                        Dim xStats As String = ""
                        Dim stats As String()

                        ' Splits Skillmake on commas and each part on spaces. Every numeric token
                        ' overwrites xStats and TauxIR, so only the last one counts. Token 50.0
                        ' with Defense 120 gives 50 + 120 / 100 × 50 / 4 = 65. Decimal tokens are
                        ' parsed after replacing the dot with a comma, which needs a current
                        ' culture whose decimal separator is a comma.
                        stats = ItemCustom.Skillmake.Split(",")
                        For Each st As String In stats
                            Dim init2 As String = st.Trim()
                            Dim init As String() = init2.Split(" ")

                            For Each xs In init
                                If InStr(xs, ".") Then
                                    xStats = xs
                                    TauxIR = CSng(xs.Replace(".", ","))
                                    TauxIR = TauxIR + CInt(Mineraux.Tag0("Defense")) / 100 * CDbl(xStats.Replace(".", ",")) / 4
                                ElseIf IsNumeric(xs) Then
                                    xStats = xs
                                    TauxIR = CSng(xs)
                                    TauxIR = TauxIR + CInt(Mineraux.Tag0("Defense")) / 100 * CDbl(xStats) / 4
                                End If

                            Next


                        Next

                        ' An empty Skillmake is left alone. A Skillmake with no numeric token
                        ' prints an error and keeps the cloned text.
                        If Not ItemCustom.Skillmake = "" Then
                            If xStats = "" Then
                                System.Console.Write("ERREUR in ExportOreItems(), Description : Erreur Loading SkillMake -> ('" & ItemCustom.Skillmake & "') in " & Piece.BaseID & " in '" & Piece.ScriptFile.FullPath.Name & "'")
                            Else
                                ' At 100 or more, with def_StackAt100 above zero, the requirement
                                ' is capped at 100.0. Otherwise it is rounded to one decimal, e.g.
                                ' 65.34 × 10 → CInt gives 653 → 65.3. Replace changes every
                                ' occurrence of the xStats text in Skillmake.
                                If TauxIR >= 100 And CInt(World.Server.GetDefnameValue("def_StackAt100")) > 0 Then
                                    ItemCustom.Skillmake = ItemCustom.Skillmake.Replace(xStats, "100.0")
                                Else
                                    ItemCustom.Skillmake = ItemCustom.Skillmake.Replace(xStats, CStr(CInt(TauxIR * 10) / 10).Replace(",", "."))


                                    ' No dot means CStr produced a whole number such as 65. A
                                    ' single entry then gets .0 appended. A multi-entry Skillmake
                                    ' is rebuilt with ", " separators: parts that are numbers on
                                    ' their own get .0, and the other parts are trimmed and
                                    ' lowered.
                                    If InStr(ItemCustom.Skillmake, ".") > 0 Then

                                    ElseIf ItemCustom.Skillmake.Split(",").Length = 1 Then

                                        ItemCustom.Skillmake = ItemCustom.Skillmake & ".0"

                                    Else

                                        Dim co As Integer = 0
                                        Dim init1 As String = ItemCustom.Skillmake
                                        ItemCustom.Skillmake = ""


                                        For Each init3 As String In init1.Split(",")

                                            If co > 0 Then
                                                ItemCustom.Skillmake &= ", "
                                            End If

                                            If IsNumeric(init3) Then
                                                ItemCustom.Skillmake = ItemCustom.Skillmake & (init3 & ".0")
                                            Else
                                                ItemCustom.Skillmake &= init3.Trim.ToLower
                                            End If
                                            co += 1
                                        Next

                                    End If


                                End If
                            End If
                        End If

                        'nom
                        ItemCustom.Name = ItemCustom.Name & NameLingot.ToLower

                        ' The e_ plus suffix event is added only once, even though TEvents is
                        ' shared with whatever Clone copied.
                        If Not ItemCustom.TEvents.Contains("e_" & BaseIDClean.ToLower) Then ItemCustom.TEvents.Add("e_" & BaseIDClean.ToLower)


                        ' Armor is scaled as a percentage of the Defense tag: Armor 20 with
                        ' Defense 120 becomes CInt(1.2 × 20) = 24. Empty or zero armor is left
                        ' untouched.
                        If ItemCustom.Armor.Trim <> "" And ItemCustom.Armor.Trim <> "0" Then
                            ItemCustom.Armor = CInt(CInt(Mineraux.Tag0("Defense")) / 100 * CInt(ItemCustom.Armor.Trim))
                        End If


                        ' The color is parked in a tag here and moved to the Color property in the
                        ' writing loop below.
                        If color.Trim <> "" Then
                            ItemCustom.SetTagValue("Color", "color_o_" & BaseIDClean.ToLower)
                        End If

                        ' The category text is "Craft - " followed by the ingot's Description.
                        ItemCustom.Category = "Craft - " & Mineraux.Description

                        ' Damage is scaled like armor. The pair "5,10" with Defense 120 becomes
                        ' "6,12", and a single "8" becomes CInt(9.6) = 10. Any conversion error is
                        ' printed, and the cloned damage is kept.
                        If ItemCustom.Dam.Trim <> "" And ItemCustom.Dam.Trim <> "0" Then
                            Try
                                Dim dmg As String() = Piece.Dam.Split(",")

                                If dmg.Length > 1 Then
                                    Dim nb1, nb2 As Integer

                                    nb1 = CInt(CSng(Mineraux.Tag0("Defense")) / 100 * CSng(dmg(0)))
                                    nb2 = CInt(CSng(Mineraux.Tag0("Defense")) / 100 * CSng(dmg(1)))

                                    ItemCustom.Dam = CStr(nb1) & "," & CStr(nb2)

                                Else
                                    ItemCustom.Dam = CInt(CSng(Mineraux.Tag0("Defense")) / 100 * ItemCustom.Dam)
                                End If
                            Catch ex As Exception
                                System.Console.WriteLine("DAMAGE ERROR : " & Piece.Dam & "(" & ex.Message & ")")
                            End Try
                        End If
                        OreItem.Add(ItemCustom)
                    End If
                Next
            End If
        Next

        ' The Export\Export Items Ore folder must already exist; FileOpen creates the file but not
        ' its folders.
        fileNumber2 = FreeFile()
        'Chemin des dossiers de scripts
        FileOpen(fileNumber2, Environment.CurrentDirectory & "\Export\Export Items Ore\Garvadex_item_misc_ore.scp", OpenMode.Output)

        PrintLine(fileNumber2, "//****************************************************************************")
        PrintLine(fileNumber2, "// Script by : Garvadex / Miratix (Sample Shard) ©2001-2004")
        PrintLine(fileNumber2, "// www.shard.example")
        PrintLine(fileNumber2, "//****************************************************************************")
        PrintLine(fileNumber2, "//")
        PrintLine(fileNumber2, "")


        Dim Finitions As CItemDef
        ' Every clone gets IsItemOre=1. A color parked in the tag is moved to Color, and the tag
        ' is blanked before GetScript produces the section text.
        For Each Finitions In OreItem
            Finitions.SetTagValue("IsItemOre", "1")


            If Finitions.Tag("Color") <> "" Then
                Finitions.Color = Finitions.Tag("Color")

                Finitions.SetTagValue("Color", "")
            End If

            Dim scp_line As String
            Dim l As String
            For Each scp_line In Finitions.GetScript

                l = scp_line
                PrintLine(fileNumber2, l)
            Next

            PrintLine(fileNumber2, "")
            PrintLine(fileNumber2, "//---------------------------------")
            PrintLine(fileNumber2, "")
        Next
        PrintLine(fileNumber2, "[EOF]")
        FileClose(fileNumber2)
    End Sub

    ''' <summary>
    ''' Bound to the test command. Writes an HTML table of every item that has both Resources and
    ''' Skillmake: its name, each resource with its count, and each required skill or tool. Each
    ''' item runs in its own Try, so a failure is logged through CLog against the item's script file
    ''' and the loop continues.
    ''' </summary>
    Public Sub ResourcesReport()
        Dim item As CItemDef


        Dim fileNumber As Integer
        fileNumber = FreeFile()

        FileOpen(fileNumber, Environment.CurrentDirectory & "\Export\Resources.html", OpenMode.Output)


        PrintLine(fileNumber, "<html>")
        PrintLine(fileNumber, "<body>")
        PrintLine(fileNumber, "<h2>Liste des objets pouvant être crée</h2>")
        PrintLine(fileNumber, "<table width=100% border=1>")
        PrintLine(fileNumber, "<tr><td><b>Nom de l'objet</b></td><td><b>Ressources demandés</b></td><td><b>Compétances et outils requis</b></td></tr>")

        Dim reslist() As CItemResource
        Dim res As CItemResource
        Dim valName As String

        Dim skillList() As CSkillMakeValue
        Dim skill As CSkillMakeValue

        For Each item In World.Items
            Try


                If item.Resources <> "" And item.Skillmake <> "" Then
                    ' Items without a Name get only a CLog warning and no row.
                    If item.Name <> "" Then

                        reslist = item.GetResourcesList

                        PrintLine(fileNumber, "<tr>")
                        PrintLine(fileNumber, "<td>")
                        PrintLine(fileNumber, ASCII2Unicode(RemovePlurialKeys(item.Name)))
                        PrintLine(fileNumber, "</td>")
                        PrintLine(fileNumber, "<td>")

                        For Each res In reslist
                            valName = res.GetName

                            ' %s% is replaced before %s, so the longer marker is not half
                            ' consumed. With Number 3, "ingot%s%" becomes "ingots"; with Number 1
                            ' it becomes "ingot".
                            If res.Number > 1 Then
                                valName = Replace(valName, "%s%", "s", 1, -1, CompareMethod.Binary)
                                valName = Replace(valName, "%s", "s", 1, -1, CompareMethod.Text)
                            Else
                                valName = Replace(valName, "%s%", "", 1, -1, CompareMethod.Text)
                                valName = Replace(valName, "%s", "", 1, -1, CompareMethod.Text)
                            End If

                            PrintLine(fileNumber, res.Number & " " & ASCII2Unicode(valName) & "<br>")
                        Next

                        PrintLine(fileNumber, "</td>")
                        PrintLine(fileNumber, "<td>")

                        skillList = item.GetSkillMakeList


                        For Each skill In skillList

                            valName = skill.GetName
                            If valName = "" Then
                                ' This throw is caught by the per-item handler below, which logs
                                ' it and moves on to the next item; the HTML already printed for
                                ' this item stays in the file.
                                Throw New Exception("ERROR in SkillMake Evaling -> '" & item.Skillmake & "' in Item = " & item.BaseID)
                            Else

                                ' Type requirements print only their name; skill requirements
                                ' print the skill title and the value formatted by Fval.
                                If skill.IsType Then
                                    PrintLine(fileNumber, valName & "<br>")
                                Else
                                    PrintLine(fileNumber, skill.Skill.Title & " " & Fval(skill.Number) & "<br>")
                                End If

                            End If

                        Next

                        PrintLine(fileNumber, "</td>")
                        PrintLine(fileNumber, "</tr>")
                    Else
                        CLog.Log(item.ScriptFile, 0, "WARNING : Please Set NAME Property to item " & item.BaseID)
                    End If
                End If


            Catch ex As Exception
                CLog.Log(item.ScriptFile, 0, ex.Message)
            End Try

        Next
        PrintLine(fileNumber, "</table>")
        PrintLine(fileNumber, "</body>")
        PrintLine(fileNumber, "</html>")

        FileClose(fileNumber)
    End Sub


    ''' <summary>
    ''' Writes two HTML pages. iteminfo.html holds a weapons table beside an armor, shield and
    ''' clothing table. charinfo.html holds a creature table. Only items without a color appear.
    ''' Each row's picture is saved as BaseID.jpg next to its page, so the img src written in the
    ''' row points at it.
    ''' </summary>
    Private Sub HTML_Report_ItemAndChar()
        Dim fileNumber As Integer
        fileNumber = FreeFile()

        '***************************
        FileOpen(fileNumber, Environment.CurrentDirectory & "\Export\ItemReport\iteminfo.html", OpenMode.Output)

        Dim item As CItemDef
        Dim imageItem As Bitmap
        Dim color As String

        PrintLine(fileNumber, "<html><body background=""../images/fond_02.jpg""><p align=center><h2>Armes/Armures/Vêtements de Garvadex</h2><h4>Dernière mise à jour le " & Date.Now.ToString & "</h4><table valign=top><tr valign=top><td>")
        PrintLine(fileNumber, "<table border=1 align=center bordercolor=black bgcolor=white cellspacing=2><tr><td><b>Image</b></td><td><b>Nom</b></td><td><b>Skill</b></td><td><b>Achetable</b></td></tr>")

        For Each item In World.Items
            ' Or evaluates every IsType call; an item qualifies when it matches any of the ten
            ' weapon types and its Color is empty or unset.
            If (item.IsType("T_WEAPON_MACE_CROOK") Or item.IsType("t_weapon_mace_sharp") Or item.IsType("t_weapon_sword") Or item.IsType("t_weapon_fence") Or item.IsType("t_weapon_axe") Or item.IsType("t_weapon_mace_smith") Or item.IsType("t_weapon_mace_pick") Or item.IsType("t_weapon_mace_staff") Or item.IsType("t_weapon_bow") Or item.IsType("t_weapon_xbow")) And item.Color = "" Then

                PrintLine(fileNumber, "<tr><td width=0 align=center bgcolor=black><img src=""" & item.BaseID & ".jpg""></td><td width=150>" & item.Name & "</td>")


                Dim skill As String

                skill = item.Skill.ToUpper
                PrintLine(fileNumber, "<td width=150>")
                ' Only five skill names get a label; every other skill, including an empty one,
                ' falls to the default text.
                Select Case skill
                    Case "FENCING"
                        PrintLine(fileNumber, "Armes d'escrime")
                    Case "MACEFIGHTING"
                        PrintLine(fileNumber, "Armes lourdes")
                    Case "WRESTLING"
                        PrintLine(fileNumber, "Combat à main nue")
                    Case "SWORDSMANSHIP"
                        PrintLine(fileNumber, "Armes légères")
                    Case "ARCHERY"
                        PrintLine(fileNumber, "Armes de tir")
                    Case Else
                        PrintLine(fileNumber, "Aucuns")
                End Select
                PrintLine(fileNumber, "</td>")


                ' Any Rare tag value other than "0" shows the rare image; "0" shows the check
                ' image.
                If item.Tag0("Rare") <> "0" Then
                    PrintLine(fileNumber, "<td align=center><img src=""images/rare.gif""></td>")
                Else
                    PrintLine(fileNumber, "<td align=center><img src=""images/check.gif""></td>")
                End If

                PrintLine(fileNumber, "</tr>")
                ' When GetImage returns Nothing, no file is saved, but the row already written
                ' still refers to BaseID.jpg.
                imageItem = item.GetImage(Me)

                If Not imageItem Is Nothing Then
                    imageItem.Save(Environment.CurrentDirectory & "\Export\ItemReport\" & item.BaseID & ".jpg", System.Drawing.Imaging.ImageFormat.Jpeg)
                End If

            End If
        Next
        PrintLine(fileNumber, "</table></td><td>")


        PrintLine(fileNumber, "<table border=1 align=center bordercolor=black bgcolor=white cellspacing=2><tr><td><b>Image</b></td><td><b>Nom</b></td><td><b>Niveau</b></td></tr>")

        For Each item In World.Items
            ' Armor-type items also need a Skillmake to be listed; the Level tag fills the third
            ' column, with a dash when it is "0".
            If (item.IsType("t_shield") Or item.IsType("t_clothing") Or item.IsType("t_armor") Or item.IsType("t_armor_leather")) And item.Color = "" Then
                If item.Skillmake <> "" Then

                    PrintLine(fileNumber, "<tr><td width=0 align=center bgcolor=black><img src=""" & item.BaseID & ".jpg""></td><td width=150>" & item.Name & "</td>")


                    Dim skill As String

                    skill = item.Skill.ToUpper

                    If item.Tag0("Level") <> "0" Then
                        PrintLine(fileNumber, "<td align=center>" & item.Tag0("Level") & "</td>")
                    Else
                        PrintLine(fileNumber, "<td align=center>-</td>")
                    End If

                    PrintLine(fileNumber, "</tr>")
                    imageItem = item.GetImage(Me)

                    If Not imageItem Is Nothing Then
                        imageItem.Save(Environment.CurrentDirectory & "\Export\ItemReport\" & item.BaseID & ".jpg", System.Drawing.Imaging.ImageFormat.Jpeg)
                    End If
                End If
            End If

        Next

        PrintLine(fileNumber, "</td></tr>")

        PrintLine(fileNumber, "</table></p></body></html>")
        FileClose(fileNumber)




        '***************************
        fileNumber = FreeFile()
        FileOpen(fileNumber, Environment.CurrentDirectory & "\Export\CharReport\charinfo.html", OpenMode.Output)
        PrintLine(fileNumber, "<html>")
        PrintLine(fileNumber, "<head></head>")
        PrintLine(fileNumber, "<body background=""../images/fond_02.jpg"">")
        PrintLine(fileNumber, "<h2>Animaux de Garvadex</h2>")
        PrintLine(fileNumber, "<h4>Dernière mise à jour le " & Date.Now.ToString & "</h4>")
        PrintLine(fileNumber, "<table width=100% border=1 cellspacing=0 cellpadding=5>")
        Dim chardef As CChardef
        For Each chardef In Me.World.Chars
            ' Joining with "" turns a Nothing category into an empty string, so ToUpper cannot
            ' fail. The match is a substring test in upper case.
            If (chardef.Category & "").ToUpper.IndexOf("GARVADEX") >= 0 Then
                Dim imageAnim As Object
                ' GetAnimation returns Object. CType throws InvalidCastException if the result is
                ' not a Bitmap; Nothing skips the conversion.
                imageAnim = chardef.GetAnimation

                If Not imageAnim Is Nothing Then
                    Dim bit As Bitmap
                    bit = CType(imageAnim, Bitmap)
                    Dim jpg As CJpeg
                    jpg = New CJpeg
                    jpg.ConvertToJPG(bit, Environment.CurrentDirectory & "\Export\CharReport\" & chardef.BaseID & ".jpg", 80)

                End If

                PrintLine(fileNumber, "<tr bgcolor=white>")
                PrintLine(fileNumber, "    <td bgcolor=black valign=middle align=center>")
                PrintLine(fileNumber, "        <img src=""" & chardef.BaseID & ".jpg"">")
                PrintLine(fileNumber, "    </td>")
                PrintLine(fileNumber, "    <td>")
                PrintLine(fileNumber, "        " & chardef.Name)
                PrintLine(fileNumber, "    </td>")
                PrintLine(fileNumber, "    <td>")
                ' Str, Dex and Int come from GetOverridesProperty and are printed as returned, one
                ' cell each.
                PrintLine(fileNumber, "        " & chardef.GetOverridesProperty("str"))
                PrintLine(fileNumber, "    </td>")
                PrintLine(fileNumber, "    <td>")
                PrintLine(fileNumber, "        " & chardef.GetOverridesProperty("dex"))
                PrintLine(fileNumber, "    </td>")
                PrintLine(fileNumber, "    <td>")
                PrintLine(fileNumber, "        " & chardef.GetOverridesProperty("int"))
                PrintLine(fileNumber, "    </td>")
                PrintLine(fileNumber, "</tr>")

            End If

        Next
        PrintLine(fileNumber, "</table>")
        PrintLine(fileNumber, "</body></html>")
        FileClose(fileNumber)

    End Sub

    ''' <summary>
    ''' Mirrors the folder tree at path into path_new, e.g. scripts into scripts_new, and rewrites
    ''' the IDs listed in st inside every copied script. CreateDirectory does nothing when the
    ''' folder already exists, so files from an earlier run are overwritten, not cleared.
    ''' </summary>
    Private Sub ExportAllItems(ByVal path As String, ByVal st As CStaticBlock)
        Directory.CreateDirectory(path & "_new")

        Dim dNew As New DirectoryInfo(path & "_new")
        Dim d As New DirectoryInfo(path)

        Me.ExportAllItemsForDir(d, dNew, st)
    End Sub

    Private Sub ExportAllItemsForDir(ByVal dOld As DirectoryInfo, ByVal dNew As DirectoryInfo, ByVal st As CStaticBlock)
        Dim d As DirectoryInfo

        ' Subfolders are mirrored and processed first, then the files of this folder.
        For Each d In dOld.GetDirectories
            Dim dNew2 As DirectoryInfo = dNew.CreateSubdirectory(d.Name)
            Me.ExportAllItemsForDir(d, dNew2, st)
        Next


        Dim f As FileInfo
        For Each f In dOld.GetFiles("*.scp")
            ' The two InStr positions are combined with a bitwise Or, which is zero only when
            ' neither npc nor _defs occurs. The test is on the lowered full path, so every file
            ' below a folder whose name contains either text is also left out and not copied.
            If (InStr(f.FullName.ToLower, "npc") Or InStr(f.FullName.ToLower, "_defs")) = 0 Then
                Me.ExportAllItemsForFile(f, dNew, st)
            End If
        Next
    End Sub

    Private Sub ExportAllItemsForFile(ByVal file As FileInfo, ByVal dir As DirectoryInfo, ByVal st As CStaticBlock)
        Console.WriteLine("Reading " & file.FullName & "...")
        ' The file is read and written with Encoding.Default, so the ANSI code page of the machine
        ' is kept on both sides.
        Dim reader As New StreamReader(file.FullName, Encoding.Default, False)
        Dim texte As String = reader.ReadToEnd
        reader.Close()

        Console.WriteLine("Replace Values...")
        Dim bu As CStaticBlock.CRemplacementID
        For Each bu In st.RemplacementIDs
            ' Replacements run one after another over the whole text, so each pattern sees the
            ' output of the earlier ones. The order of RemplacementIDs therefore matters. Only
            ' whole IDs are replaced.
            texte = Regex.Replace(texte, "\b" & CScriptObj.NumericToHexa(bu.oldID) & "\b", CScriptObj.NumericToHexa(bu.newID), RegexOptions.IgnoreCase Or RegexOptions.Multiline)

        Next

        Console.WriteLine("Writing " & file.FullName & "...")
        Dim writer As New StreamWriter(dir.FullName & "\" & file.Name, False, Encoding.Default)
        writer.Write(texte)
        writer.Close()
    End Sub

    ''' <summary>
    ''' Makes three passes over the loaded scripts. Trailing lines that are empty once comments are
    ''' removed are dropped from every item event and every char event. Fix runs on each chardef
    ''' before its events are trimmed. Every defname has its tabs removed and is trimmed.
    ''' </summary>
    Private Sub scpGarbageCollector()

        Dim i As Integer
        Dim item As CItemDef
        Dim events As CEvent
        For Each item In Me.World.Items
            ' enleve les events null rajoutés sur les fonctions qui n'ont pas été utilisé
            For Each events In item.Events
                If events.Lines.Count > 0 Then
                    ' Walks back from the last line and stops at the first line with content. An
                    ' event made only of blank or comment lines ends up empty, and the i < 0 check
                    ' stops the loop before Item(-1) would be read.
                    i = events.Lines.Count - 1
                    Do While CScriptObj.RemoveComments(events.Lines.Item(i)).Trim() = ""
                        events.Lines.RemoveAt(i)
                        i -= 1
                        If i < 0 Then Exit Do
                    Loop
                End If
            Next
        Next

        Dim chardef As CChardef
        Dim events2 As CEvent
        ' Fix is called on each chardef before its events are trimmed.
        For Each chardef In Me.World.Chars
            ' enleve les events null rajoutés sur les fonctions qui n'ont pas été utilisé
            chardef.Fix()
            For Each events2 In chardef.Events
                If events2.Lines.Count > 0 Then
                    i = events2.Lines.Count - 1
                    Do While CScriptObj.RemoveComments(events2.Lines.Item(i)).Trim() = ""
                        events2.Lines.RemoveAt(i)
                        i -= 1
                        If i < 0 Then Exit Do
                    Loop
                End If
            Next

        Next

        ' The CDefname objects are changed in place, so every list holding them sees the trimmed
        ' names and values.
        Dim defname As CDefname
        ' enleve les \tab  et autre saloperies
        For i = 0 To Me.World.DefNames.Count - 1
            defname = Me.World.DefNames.Item(i)
            defname.Name = defname.Name.Replace(vbTab, "").Trim()
            defname.Value = defname.Value.Replace(vbTab, "").Trim()
        Next

    End Sub

    ''' <summary>
    ''' Uses a fresh CStaticBlock on every run; all the work is done by ReplaceAllTileID.
    ''' </summary>
    Private Sub ReplaceStatics()
        Console.WriteLine("Writing new statics...")
        Dim st As New CStaticBlock
        st.ReplaceAllTileID()
        Console.WriteLine("finish !")
    End Sub


    ''' <summary>
    ''' Depth-first: the files of a folder load before its subfolders. The order within a folder is
    ''' whatever GetFiles and GetDirectories return, which .NET does not guarantee to be sorted.
    ''' </summary>
    Private Sub LoadFiles(ByVal directory As DirectoryInfo)
        Dim f As FileInfo

        For Each f In directory.GetFiles("*.scp")
            Console.WriteLine("Loading file " & f.Name)
            Dim scriptFile As New CScriptFile(f.FullName, World)

            Me.ScpFiles.Add(scriptFile)
        Next


        Dim d As DirectoryInfo
        For Each d In directory.GetDirectories
            LoadFiles(d)
        Next
    End Sub

    ''' <summary>
    ''' Moves art entries patched through the verdata cache onto free art IDs, and keeps tiledata
    ''' and radar colors in step. It saves the three data files to Export, then rewrites item
    ''' definitions and copies of every script to the new IDs, and regenerates the ore items and
    ''' crafting menus. Cr collects each old→new pair as it is made.
    ''' </summary>
    Private Sub InitVerdataExport()
        Dim Cr As New CStaticBlock
        Dim ArtID As ArrayList = Me.cache_Artwork.GetHandledArt()
        Dim VerdataIDs As ArrayList = cache_Verdata.GetHandledArt

        Dim artFree As ArrayList = Me.cache_Artwork.GetFreeArt()
        Dim notFreeArtFree As New ArrayList
        Dim newIDArt As Integer

        ' Faire une exception pour ce fichier car les id ne sont pas negatif par erreur dans VerData.Mul :
        Dim ModifierArtWork As ArrayList
        Console.WriteLine("Import Artworks.txt...")
        ' IDs listed in this file stay in artFree even when a verdata block already uses them.
        ModifierArtWork = CArray.GetIntArrayFromFile(Environment.CurrentDirectory & "\Import\Exceptions\artworks.txt")

        Dim oldIDBody, newIDBody As Integer
        Console.WriteLine("Import Body.def...")
        Dim BodyDefFile As New CBodyDef()
        ' The body definition file is loaded from Import and saved unchanged to Export.
        BodyDefFile.Load(Environment.CurrentDirectory & "\Import\CopieAtEndOf_body.def")
        BodyDefFile.SaveAs(Environment.CurrentDirectory & "\Export\CopieAtEndOf_body.def")

        Dim oldID As Integer
        Console.WriteLine("Comparing IDs...")
        Dim mistakes As New ArrayList
        ' Removes from artFree every ID that a verdata block already uses (Block - 16384), unless
        ' artworks.txt lists it. A block of 16400 gives 16; if 16 is free and not listed, it is
        ' dropped. Matches are gathered first, because removing from artFree inside the loop would
        ' shift its indices.
        For i As Integer = 0 To artFree.Count - 1

            For j As Integer = 0 To cache_Verdata.VerdataData.Length - 1
                oldID = cache_Verdata.VerdataData(j).Block - 16384
                If artFree.Item(i) = oldID And Not ModifierArtWork.Contains(oldID) Then
                    mistakes.Add(artFree.Item(i))
                End If
            Next
        Next

        For Each i As Integer In mistakes
            artFree.Remove(i)
        Next

        For j As Integer = 0 To cache_Verdata.VerdataData.Length - 1
            ' Only entries with FileID 4 are considered, and only when the derived ID is one of
            ' the handled art IDs.
            If cache_Verdata.VerdataData(j).FileID = 4 Then
                oldIDBody = cache_Verdata.VerdataData(j).Block
                oldID = cache_Verdata.VerdataData(j).Block - 16384

                If ArtID.Contains(oldID) Then

                    Dim tileOldItemID, tileNewItemID As Ultima.ItemData

                    ' The same ID is read twice: GetTileData supplies the record that moves to the
                    ' new ID, and the default indexer supplies the one written back at the old ID.
                    tileOldItemID = cache_Tiledata.GetTileData(oldID)
                    tileNewItemID = cache_Tiledata(oldID)

                    ' The move happens only when m_unknown5 is 0 and, for each of the values 11
                    ' and 16, at least one of the two records has a different m_Quality.
                    If (tileOldItemID.m_unknown5 = 0 And (tileOldItemID.m_Quality <> 11 Or tileNewItemID.m_Quality <> 11) And (tileOldItemID.m_Quality <> 16 Or tileNewItemID.m_Quality <> 16)) Then

                        ' Each move takes the first free ID. When artFree is empty, artFree(0)
                        ' throws ArgumentOutOfRangeException, and since the saves come later no
                        ' file is written.
                        newIDArt = artFree(0)
                        newIDBody = artFree(0) + 16384
                        ' The verdata block is moved by the same offset it was read with: new ID
                        ' 300 gives block 16684.
                        cache_Verdata.VerdataData(j).Block = newIDArt + 16384
                        cache_Tiledata.SetTileData(newIDArt, tileOldItemID)
                        cache_Tiledata.SetTileData(oldID, tileNewItemID)

                        Console.WriteLine("0" & Hex(oldID) & " -> 0" & Hex(newIDArt) & " (" & tileOldItemID.m_Name & ")")
                        artFree.RemoveAt(0)

                        ' Radar colors are keyed by the block-based IDs. The new block gets the
                        ' old block's color from GetColor, and the old block is set again from the
                        ' indexer.
                        cache_RacarCol.SetColor(newIDBody, cache_RacarCol.GetColor(oldIDBody))
                        cache_RacarCol.SetColor(oldIDBody, cache_RacarCol(oldIDBody))

                        ' Each pair recorded here is later applied to the in-memory items and to
                        ' every copied script.
                        Cr.AddRemplacementID(oldID, newIDArt)
                    End If


                End If
            End If
        Next

        Console.WriteLine("saving RadarCol.mul...")
        cache_RacarCol.SaveAs(Environment.CurrentDirectory & "\Export\radarcol.mul")

        Console.WriteLine("saving Verdata.mul...")
        ' Verdata is saved from the client folder given by PathUO and written into Export.
        cache_Verdata.SaveAs(PathUO & "\Verdata.mul", Environment.CurrentDirectory & "\Export\Verdata.mul")

        Console.WriteLine("saving TileData.mul...")
        cache_Tiledata.SaveAs(Environment.CurrentDirectory & "\Export\TileData.mul")

        Console.WriteLine("compiling new scripts...")
        ' Each item is checked against every pair in Cr, in order, so a later pair can act on the
        ' result of an earlier one. DispID 0 is skipped. BaseID, ID and DupeItem change only when
        ' they parse as hex and equal the old ID. Dupelist is rewritten with whole-word matches.
        For j As Integer = 0 To World.Items.Count - 1
            Dim item As CItemDef = World.Items(j)

            Dim remp As CStaticBlock.CRemplacementID
            For Each remp In Cr.RemplacementIDs

                If Not (item.DispID = 0) Then
                    If item.DispID = remp.oldID Then
                        item.DispID = remp.newID
                    End If
                End If

                If IsHexaDecimal(item.BaseID) Then

                    If (HexaToNumeric(item.BaseID) = remp.oldID) Then
                        item.BaseID = NumericToHexa(remp.newID)
                    End If

                End If

                If IsHexaDecimal(item.ID) Then
                    If (HexaToNumeric(item.ID) = remp.oldID) Then
                        item.ID = NumericToHexa(remp.newID)
                    End If
                End If

                If IsHexaDecimal(item.DupeItem) Then
                    If (HexaToNumeric(item.DupeItem) = remp.oldID) Then
                        item.DupeItem = NumericToHexa(remp.newID)
                    End If
                End If

                If Not item.Dupelist Is Nothing Then
                    item.Dupelist = Regex.Replace(item.Dupelist, "\b" & NumericToHexa(remp.oldID) & "\b", NumericToHexa(remp.newID), RegexOptions.IgnoreCase)
                End If


            Next

        Next

        Console.WriteLine("exporting new scripts...")
        ' Writes the rewritten copies into scripts_new beside the scripts folder; the original
        ' scripts are left as they are.
        Me.ExportAllItems(Me.SpherePath & "\scripts", Cr)


        Console.WriteLine("exporting new ores items with the new configuration...")
        Me.ExportOreItems()

        Console.WriteLine("exporting crafting...")
        Me.ExportBlackSmithMenu("tinkering")
        Me.ExportBlackSmithMenu("tailoring")
        Me.ExportBlackSmithMenu("blacksmithing")
        Me.ExportBlackSmithMenu("magery")
        Me.ExportBlackSmithMenu("alchemy")
        Me.ExportBlackSmithMenu("bowcraft")
        Me.ExportBlackSmithMenu("carpentry")
        Me.ExportBlackSmithMenu("cooking")

        Console.WriteLine("saving Statics0.mul...")

        Console.WriteLine("Done !")
    End Sub

    ''' <summary>
    ''' Deletes SpherePath\scripts_bin and everything in it, then rebuilds it from
    ''' SpherePath\scripts; the path argument is not used for either folder.
    ''' </summary>
    Private Sub CompileScript(ByVal path As String)
        If System.IO.Directory.Exists(Me.SpherePath & "\scripts_bin") Then
            System.IO.Directory.Delete(Me.SpherePath & "\scripts_bin", True)
        End If

        Dim d As New DirectoryInfo(Me.SpherePath & "\scripts")
        _CompileDir(d)
    End Sub

    Private Sub _CompileDir(ByVal dir As DirectoryInfo)

        ' The whole path is lowered and every "\scripts" in it becomes "\scripts_bin", e.g.
        ' c:\srv\scripts\items becomes c:\srv\scripts_bin\items.
        Dim binDir As String = dir.FullName.ToLower.Replace("\scripts", "\scripts_bin")
        System.IO.Directory.CreateDirectory(binDir)

        Dim f As FileInfo
        ' Each file is read completely into a list before its copy is written. Comments are
        ' removed, tabs become spaces, lines are trimmed, and lines left empty are dropped.
        For Each f In dir.GetFiles("*.scp")
            Dim list As New ArrayList
            Dim fileNumber As Integer = FreeFile()
            FileOpen(fileNumber, f.FullName, OpenMode.Input)
            Dim line As String
            While Not (EOF(fileNumber))
                line = LineInput(fileNumber)
                line = CScriptObj.RemoveComments(line)

                line = line.Replace(vbTab, " ")
                line = line.Trim
                If line <> "" Then list.Add(line)
            End While
            FileClose(fileNumber)

            fileNumber = FreeFile()
            FileOpen(fileNumber, binDir & "\" & f.Name, OpenMode.Output, OpenAccess.Write)
            For Each line In list
                PrintLine(fileNumber, line)
            Next
            FileClose(fileNumber)
        Next

        Dim d As DirectoryInfo
        For Each d In dir.GetDirectories
            _CompileDir(d)
        Next
    End Sub

    ''' <summary>
    ''' Leather counterpart of ExportOreItems. For each hide type from GetHidesItem, it clones every
    ''' leather armor piece that is crafted from i_hides_cut and has a Skillmake. The resources
    ''' point at the matching i_cuir_ item, the hide's Defense tag is added to armor, and the hide's
    ''' color and category are applied. All clones are written to one .scp file under Export Items
    ''' Ore.
    ''' </summary>
    Private Sub ExportCuirItems()
        Dim fileNumber2 As Integer
        Console.WriteLine("Exporting Items...")

        Dim i, k As Integer
        Dim ICArmor As ArrayList
        Dim ICWeapon As New ArrayList
        Dim OreItem As New ArrayList
        ICArmor = CItemDef.GetHidesItem(Me.World.Items)

        For Each CurrentItem As CItemDef In Me.World.Items
            If CurrentItem.IsType("t_armor_leather") Then
                If CurrentItem.Resources <> "" Then
                    If InStr(CurrentItem.Resources, "i_hides_cut") <> 0 Then
                        ICWeapon.Add(CurrentItem)
                    End If
                End If
            End If
        Next

        For i = 0 To ICArmor.Count - 1
            Dim Cuir As CItemDef = ICArmor.Item(i)

            Dim color As String = Cuir.Color
            Dim nameCleaner As String = Cuir.Name
            ' Mid from position 8 drops the first seven characters: a BaseID such as i_cuir_abc
            ' gives abc, and the resource replacement below puts i_cuir_ back in front of it.
            Dim NameLingot As String = Mid(Cuir.Name, 8, Len(Cuir.Name))
            Dim BaseIDClean As String = Mid(Cuir.BaseID, 8)

            System.Console.WriteLine("Exporting '" & BaseIDClean.ToLower & "'...")
            For k = 0 To ICWeapon.Count - 1
                Dim Piece As CItemDef = ICWeapon.Item(k)

                If Piece.Skillmake <> "" Then
                    Dim ItemType As CServer.ItemCuirType
                    ' An unrecognised subsection, or an armures makadoks item of neither armor
                    ' type, only prints an error; the piece is still cloned below.
                    Select Case Piece.Subsection.ToLower

                        Case "armures de cuir"
                            ItemType = CServer.ItemCuirType.LEATHER_ARMOR
                        Case "armures cloutee armor"
                            ItemType = CServer.ItemCuirType.STUDDED_ARMOR
                        Case "armure feminine"
                            ItemType = CServer.ItemCuirType.FEMALE_ARMOR
                        Case "armures d'os"
                            ItemType = CServer.ItemCuirType.OS
                        Case "casques"
                            ItemType = CServer.ItemCuirType.HELMETS
                        Case "armures makadoks"
                            If Piece.IsType("t_armor") Then
                                ItemType = CServer.ItemCuirType.STUDDED_ARMOR
                            ElseIf Piece.IsType("t_armor_leather") Then
                                ItemType = CServer.ItemCuirType.LEATHER_ARMOR
                            Else
                                System.Console.WriteLine("ERROR : Could not find class ITEMTYPE of item " & Piece.BaseID & " in " & Piece.ScriptFile.FullPath.Name)
                            End If
                        Case Else
                            System.Console.WriteLine("ERROR : Could not find class ITEMTYPE of item " & Piece.BaseID & " in " & Piece.ScriptFile.FullPath.Name)
                    End Select

                    'CREATION MINERAUX
                    Dim BaseIDPerso As String
                    Dim ItemCustom As CItemDef

                    ' The new BaseID joins the piece's Defname and the hide suffix, e.g. i_tunic
                    ' with abc gives i_tunic_abc.
                    BaseIDPerso = Piece.Defname & "_" & BaseIDClean

                    ItemCustom = CItemDef.GetItemWithBaseID(BaseIDPerso, World)
                    ' As in the ore export, an existing definition with this BaseID is removed
                    ' from World.Items, and the clone is not added back.
                    If Not ItemCustom Is Nothing Then World.Items.Remove(ItemCustom)

                    ItemCustom = New CItemDef
                    'creating additional properties of my items
                    ItemCustom = Piece.Clone

                    ItemCustom.Defname2 = ""
                    ItemCustom.Defname = ""
                    ' Only hex BaseIDs are renamed here, unlike the ore export, which also renames
                    ' numeric ones; other pieces keep the source's BaseID and ID.
                    If IsHexaDecimal(Piece.BaseID) Then

                        If Piece.Defname <> "" Then
                            ItemCustom.ID = Piece.Defname
                        Else
                            ItemCustom.ID = Piece.BaseID
                        End If
                        ItemCustom.BaseID = BaseIDPerso
                    End If

                    ' Both i_hides_cut and ingot_iron are replaced, ignoring case, by i_cuir_ plus
                    ' the suffix.
                    ItemCustom.Resources = Replace(ItemCustom.Resources, "i_hides_cut", "i_cuir_" & BaseIDClean, 1, -1, CompareMethod.Text)
                    ItemCustom.Resources = Replace(ItemCustom.Resources, "ingot_iron", "i_cuir_" & BaseIDClean, 1, -1, CompareMethod.Text)

                    'nom
                    ItemCustom.Name &= NameLingot


                    If ItemCustom.Armor.Trim <> "" And ItemCustom.Armor.Trim <> "0" Then
                        ' Leather adds the hide's Defense tag to armor instead of scaling it:
                        ' armor 13 with Defense 5 gives 18.
                        ItemCustom.Armor = CInt(ItemCustom.Armor + CInt(Cuir.Tag0("Defense")))
                    End If


                    ' The hide's color goes straight onto Color; there is no tag step as in the
                    ' ore export.
                    If color <> "" Then ItemCustom.Color = color

                    ItemCustom.Category = "Cuirs - " & Cuir.Description

                    OreItem.Add(ItemCustom)
                End If

            Next
        Next


        fileNumber2 = FreeFile()
        'Chemin des dossiers de scripts
        FileOpen(fileNumber2, Environment.CurrentDirectory & "\Export\Export Items Ore\Garvadex_item_misc_cuir.scp", OpenMode.Output)


        PrintLine(fileNumber2, "//****************************************************************************")
        PrintLine(fileNumber2, "// Script by : Garvadex / Miratix (Sample Shard) ©2001-2004")
        PrintLine(fileNumber2, "// www.shard.example")
        PrintLine(fileNumber2, "//****************************************************************************")
        PrintLine(fileNumber2, "//")
        PrintLine(fileNumber2, "")


        For Each Cuir As CItemDef In OreItem
            Dim oneScript As String

            For Each oneScript In Cuir.GetScript
                PrintLine(fileNumber2, oneScript)
            Next
            PrintLine(fileNumber2, "")
            PrintLine(fileNumber2, "//---------------------------------")
            PrintLine(fileNumber2, "")

        Next

        PrintLine(fileNumber2, "[EOF]")
        FileClose(fileNumber2)
    End Sub

    ''' <summary>
    ''' Writes one crafting dialog script for a skill, or for all skills when Skill is empty. It has
    ''' a top dialog listing categories, one dialog per category listing its subsections, and one
    ''' dialog per subsection listing its items. Each dialog has a matching button section.
    ''' Categories, subsections and items are also saved through base.CN. Only non-rare items with
    ''' both Skillmake and Resources are listed.
    ''' </summary>
    Public Sub ExportBlackSmithMenu(Optional ByVal Skill As String = "")
        Dim base As New CBaseClass


        ' base.CN stays open for the whole export and is closed only after the file is written.
        base.CN.Open()

        Dim fileNumber, compteur As Integer

        Dim cookInside As Boolean = False

        ' def_IndexCraft switches every label from inline dtext to text lines that carry an index
        ' into a separate TEXT section; the defname must exist, or CInt throws.
        If CInt(GetDefnameValue("def_IndexCraft")) > 0 Then
            cookInside = True
        End If


        Console.WriteLine("GetCraftableItem(" & Skill & ")...")

        ' The skill is lowered, trimmed and stripped of skill_, so Skill_Tinkering becomes
        ' tinkering.
        Skill = Skill.ToLower.Trim
        Skill = Skill.Replace("skill_", "")
        ' This replaces the server-wide cache field, so every later user of cache_Tiledata sees
        ' this new instance.
        Me.cache_Tiledata = New CTileDataInfo

        Dim currentCategory As CItemCategory
        Dim newCategoriesByClasse As New ArrayList

        ' Builds filtered copies of the category and subsection tree; subsections and categories
        ' left without items are dropped.
        For Each currentCategory In categories.Categories
            Dim newCategory As CItemCategory
            Dim newSubsections As New ArrayList

            newCategory = New CItemCategory(currentCategory.Name)

            Dim currentSubsection As CItemSubsection
            For Each currentSubsection In currentCategory.Subsections
                Dim newItems As New ArrayList
                Dim newSubsection As CItemSubsection
                newSubsection = New CItemSubsection(currentSubsection.Name)

                For Each itemSource As CItemDef In currentSubsection.Items
                    If itemSource.Skillmake <> "" And itemSource.Resources <> "" And CInt(itemSource.Tag0("rare")) = 0 Then
                        If Skill <> "" Then
                            ' The match is a substring test on the lowered Skillmake, so any
                            ' Skillmake that contains the skill text qualifies.
                            If InStr(itemSource.Skillmake.ToLower, Skill) Then
                                If itemSource.Name = "" Then
                                    ' A missing name is filled in from tiledata on the shared item
                                    ' object itself, so later exports see it too. Items whose name
                                    ' is still blank are left out.
                                    itemSource.Name = Me.cache_Tiledata.GetTileData(itemSource.DispID).m_Name.Trim
                                End If

                                If itemSource.Name.Trim <> "" Then
                                    newSubsection.Items.Add(itemSource)
                                End If
                            End If
                        Else
                            If itemSource.Name = "" Then
                                itemSource.Name = Me.cache_Tiledata.GetTileData(itemSource.DispID).m_Name.Trim
                            End If

                            If itemSource.Name.Trim <> "" Then
                                newSubsection.Items.Add(itemSource)
                            End If
                        End If
                    End If
                Next

                If newSubsection.Items.Count > 0 Then
                    newCategory.Subsections.Add(newSubsection)
                End If
            Next

            If newCategory.Subsections.Count > 0 Then
                newCategoriesByClasse.Add(newCategory)
            End If
        Next

        Dim g As Integer
        ' An empty category name becomes Aucune Categorie, and empty subsection names become
        ' Aucune Section. A dash in a subsection name renames the category to the text between its
        ' first and second dash. A dash in a non-empty category name renames it the same way, e.g.
        ' "Craft - Fer" becomes "Fer".
        For g = 0 To newCategoriesByClasse.Count - 1
            Dim q As CItemCategory = newCategoriesByClasse(g)

            If q.Name.Trim = "" Then
                q.Name = "Aucune Categorie"

                Dim t As Integer
                For t = 0 To q.Subsections.Count - 1
                    Dim qq As CItemSubsection = q.Subsections(t)
                    If qq.Name.Trim = "" Then
                        qq.Name = "Aucune Section"
                    Else
                        If InStr(qq.Name, "-") Then
                            Dim po As String() = qq.Name.Split("-")
                            q.Name = po(1).Trim
                        End If
                    End If

                Next
            Else
                If InStr(q.Name, "-") Then
                    Dim po As String() = q.Name.Split("-")
                    q.Name = po(1).Trim
                End If
            End If
        Next

        ' An empty skill becomes craft. That name is used in every dialog name, and the output
        ' file then gets no skill suffix.
        If Skill = "" Then
            Skill = "craft"
        End If


        fileNumber = FreeFile()
        FileOpen(fileNumber, Environment.CurrentDirectory & "\Export\Garvadex_sys_crafting" & IIf(Skill <> "craft", "_" & Skill, "") & ".scp", OpenMode.Output)

        PrintLine(fileNumber, "//****************************************************************************")
        PrintLine(fileNumber, "// Script by : Garvadex / Miratix (Sample Shard) ©2001-2004")
        PrintLine(fileNumber, "// www.shard.example")
        PrintLine(fileNumber, "//****************************************************************************")
        PrintLine(fileNumber, "//")
        PrintLine(fileNumber, "")
        PrintLine(fileNumber, "[Dialog d_" & Skill & "]")
        ' Every dialog starts with the same fixed header; the embedded line breaks plus
        ' PrintLine's own newline end it with a blank line.
        PrintLine(fileNumber, "20,20" & vbCrLf & "resizepic 0 0 2620 650 397" & vbCrLf & "checkertrans 5 5 640 387" & vbCrLf)
        ' In index mode the title line points at entry 0 of the TEXT section, which is where the
        ' title is printed.
        If cookInside Then
            PrintLine(fileNumber, "text " & 30 & " " & 20 & " " & 53 & " 0")
        Else
            PrintLine(fileNumber, "dtext " & 30 & " " & 20 & " " & 53 & " <serv.skill.skill_" & Skill & ".title>")
        End If


        ' Entries go down in steps of 20 from y = 50. Once y passes 350 a new column starts 175 to
        ' the right, so each column holds 16 entries (50 to 350) and columns start at 30, 205, 380
        ' and so on.
        Dim page As Integer
        page = 30
        Dim y As Integer
        y = 50

        Dim classes As New ArrayList

        Dim cteg As CItemCategory
        For Each cteg In newCategoriesByClasse
            ' compteur numbers the categories from 1. The same numbers are used for the buttons,
            ' the On= handlers and the names of the category dialogs, so all three loops must walk
            ' newCategoriesByClasse in the same order.
            compteur += 1
            PrintLine(fileNumber, "button " & page & " " & y & " 1209 1210 1 0 " & compteur)

            If cookInside Then
                PrintLine(fileNumber, "text " & page + 20 & " " & y & " " & 1152 & " " & compteur)
                classes.Add(cteg.Name)
            Else
                PrintLine(fileNumber, "dtext " & page + 20 & " " & y & " " & 1152 & " " & cteg.Name)
            End If


            y = y + 20

            If y > 350 Then
                y = 50
                page = page + 175
            End If
        Next

        ' The TEXT section lists the title first and then the names in button order, so index 0 is
        ' the title and index n is the n-th entry.
        If cookInside Then
            PrintLine(fileNumber, "")
            PrintLine(fileNumber, "[Dialog d_" & Skill & " TEXT]")
            PrintLine(fileNumber, "<serv.skill.skill_" & Skill & ".title>")
            Dim s As String
            For Each s In classes
                PrintLine(fileNumber, s)
            Next
        End If


        PrintLine(fileNumber, "")
        PrintLine(fileNumber, "[Dialog d_" & Skill & " button]")

        ' Reset so that this pass hands out the same numbers as the button pass above.
        compteur = 0

        For Each cteg In newCategoriesByClasse
            compteur += 1
            PrintLine(fileNumber, "On=" & compteur)
            PrintLine(fileNumber, "src.sdialog d_" & Skill & "_" & compteur)
            PrintLine(fileNumber, "")
        Next


        classes.Clear()

        PrintLine(fileNumber, "//********************************************")

        Dim Subsection As CItemSubsection

        compteur = 0
        For Each cteg In newCategoriesByClasse
            compteur += 1
            PrintLine(fileNumber, "")
            PrintLine(fileNumber, "[Dialog d_" & Skill & "_" & compteur & "]")
            PrintLine(fileNumber, "20,20" & vbCrLf & "resizepic 0 0 2620 650 397" & vbCrLf & "checkertrans 5 5 640 387" & vbCrLf)

            If cookInside Then
                PrintLine(fileNumber, "text " & 30 & " " & 20 & " " & 53 & " 0")
            Else
                PrintLine(fileNumber, "dtext " & 30 & " " & 20 & " " & 53 & " " & cteg.Name)
            End If

            Dim u As Integer = 0


            page = 30
            y = 50
            For Each Subsection In cteg.Subsections
                u += 1
                PrintLine(fileNumber, "button " & page & " " & y & " 1209 1210 1 0 " & u)
                If cookInside Then
                    PrintLine(fileNumber, "text " & page + 20 & " " & y & " " & 1152 & " " & u)
                    classes.Add(Subsection.Name)
                Else
                    PrintLine(fileNumber, "dtext " & page + 20 & " " & y & " " & 1152 & " " & Subsection.Name)
                End If

                y = y + 20

                If y > 350 Then
                    y = 50
                    page = page + 175
                End If
            Next

            If cookInside Then
                PrintLine(fileNumber, "")
                PrintLine(fileNumber, "[Dialog d_" & Skill & "_" & compteur & " TEXT]")
                PrintLine(fileNumber, cteg.Name)
                Dim s As String
                For Each s In classes
                    PrintLine(fileNumber, s)
                Next

            End If

            PrintLine(fileNumber, "")
            PrintLine(fileNumber, "[Dialog d_" & Skill & "_" & compteur & " button]")


            u = 0
            page = 30
            y = 50

            ' Button 0 returns to the top-level dialog, and each numbered button opens the dialog
            ' of that subsection.
            PrintLine(fileNumber, "On=0")
            PrintLine(fileNumber, "src.sdialog d_" & Skill & "")
            PrintLine(fileNumber, "")

            For Each Subsection In cteg.Subsections

                u += 1

                PrintLine(fileNumber, "On=" & u)
                PrintLine(fileNumber, "src.sdialog d_" & Skill & "_" & compteur & "_" & u)
                PrintLine(fileNumber, "")

            Next

            classes.Clear()
        Next


        PrintLine(fileNumber, "//********************************************")

        Dim objs As CItemCategory
        compteur = 0
        For Each objs In newCategoriesByClasse
            ' Each category is saved before its subsections, which then pass objs.ID to
            ' Subsection.Save.
            objs.Save(base.CN, Skill)
            compteur += 1
            Dim compteur_ss As Integer = 0

            For Each Subsection In objs.Subsections
                compteur_ss += 1
                PrintLine(fileNumber, "[Dialog d_" & Skill & "_" & compteur & "_" & compteur_ss & "]")
                PrintLine(fileNumber, "20,20" & vbCrLf & "resizepic 0 0 2620 650 397" & vbCrLf & "checkertrans 5 5 640 387" & vbCrLf)

                '*******************************************************
                ' AJOUT TITRE SOUS SELECTION


                If cookInside Then
                    PrintLine(fileNumber, "text " & 30 & " " & 20 & " " & 53 & " 0")
                Else
                    PrintLine(fileNumber, "dtext " & 30 & " " & 20 & " " & 53 & " " & Subsection.Name)
                End If


                '*******************************************************

                page = 30
                y = 50
                Subsection.Save(base.CN, objs.ID)

                Dim bo As Integer = 0
                Dim itm As CItemDef

                For Each itm In Subsection.Items
                    bo += 1
                    PrintLine(fileNumber, "button " & page & " " & y & " 1209 1210 1 0 " & bo)

                    ' With def_UseQVAL at zero or less, each label is an if/else block that shows
                    ' 1152 when canmakeskill holds and 37 otherwise. Above zero, the same choice
                    ' is written inline with QVAL.
                    If CInt(GetDefnameValue("def_UseQVAL")) <= 0 Then
                        PrintLine(fileNumber, "if (<canmakeskill " & itm.GetTopDefname & ">)")


                        If cookInside Then
                            PrintLine(fileNumber, "text " & page + 20 & " " & y & " " & 1152 & " " & bo)
                            ' The item names are collected for the TEXT section so that index bo
                            ' matches the bo-th name.
                            classes.Add(itm.Name)
                        Else
                            PrintLine(fileNumber, "dtext " & page + 20 & " " & y & " " & 1152 & " " & itm.Name)
                        End If

                        PrintLine(fileNumber, "else")

                        If cookInside Then
                            PrintLine(fileNumber, "text " & page + 20 & " " & y & " " & 37 & " " & bo)

                        Else
                            PrintLine(fileNumber, "dtext " & page + 20 & " " & y & " " & 37 & " " & itm.Name)

                        End If
                        PrintLine(fileNumber, "endif")

                    Else
                        If cookInside Then
                            PrintLine(fileNumber, "text " & page + 20 & " " & y & " <QVAL <canmakeskill " & itm.GetTopDefname & "> ? " & 1152 & " : " & 37 & "> " & bo)

                            classes.Add(itm.Name)
                        Else
                            PrintLine(fileNumber, "dtext " & page + 20 & " " & y & " <QVAL <canmakeskill " & itm.GetTopDefname & "> ? " & 1152 & " : " & 37 & "> " & itm.Name)

                        End If




                    End If

                    ' Each listed item is also stored through base.CN under its subsection, with
                    ' its name and top defname.
                    Subsection.AddItem(itm.Name, itm.GetTopDefname, base.CN)

                    y = y + 20

                    If y > 350 Then
                        y = 50
                        page = page + 175
                    End If
                Next

                If cookInside Then

                    PrintLine(fileNumber, "")
                    PrintLine(fileNumber, "[Dialog d_" & Skill & "_" & compteur & "_" & compteur_ss & " TEXT]")
                    Dim s As String
                    PrintLine(fileNumber, Subsection.Name)

                    For Each s In classes
                        PrintLine(fileNumber, s)
                    Next

                End If

                bo = 0

                '*******************************************************

                PrintLine(fileNumber, "")
                PrintLine(fileNumber, "[Dialog d_" & Skill & "_" & compteur & "_" & compteur_ss & " button]")

                PrintLine(fileNumber, "On=0")
                PrintLine(fileNumber, "src.sdialog d_" & Skill & "_" & compteur)
                PrintLine(fileNumber, "")

                ' Button 0 returns to the category dialog, and each numbered button calls
                ' CraftInfo for that item. The item's top defname, a color and the dialog suffix
                ' are passed on.
                For Each itm In Subsection.Items
                    bo += 1

                    PrintLine(fileNumber, "On=" & bo)

                    Dim color As String = itm.Color

                    Dim cont As Boolean = False

                    ' A numeric or hex color is passed as it is, and any other text is replaced by
                    ' its defname value, which can be empty. An empty or unset color passes 0.
                    If color <> Nothing Then
                        If color <> "" Then
                            If IsNumeric(color) Or IsHexaDecimal(color) Then

                            Else
                                color = Me.GetDefnameValue(color)
                            End If
                            cont = True
                        End If
                    End If


                    If cont = False Then
                        PrintLine(fileNumber, "Src.CraftInfo " & itm.GetTopDefname & ", 0, " & Skill & "_" & compteur & "_" & compteur_ss)
                    Else
                        PrintLine(fileNumber, "Src.CraftInfo " & itm.GetTopDefname & ", " & color & ", " & Skill & "_" & compteur & "_" & compteur_ss)
                    End If

                    PrintLine(fileNumber, "")
                Next

                ' Cleared per subsection so each TEXT section holds only its own names.
                classes.Clear()
            Next
        Next
        PrintLine(fileNumber, "")
        PrintLine(fileNumber, "[EOF]")
        FileClose(fileNumber)

        base.CN.Close()
    End Sub


    ''' <summary>
    ''' Refills a SQL Server database on the local default instance using Windows authentication.
    ''' The ps_cleartables procedure runs first, then the skills are inserted. Every character with
    ''' an account then gets one row, with its non-zero skills and all its tags.
    ''' </summary>
    Public Sub CharactersReport()
        Dim sqlConnection As New SqlConnection("workstation id=""workstation.example"";packet size=4096;integrated security=SSPI;data source="".""" & _
                                   ";persist security info=False;initial catalog=inscriptions")

        Dim sqlCmd As New SqlCommand()
        sqlCmd.Connection = sqlConnection

        sqlConnection.Open()

        sqlCmd.CommandType = CommandType.StoredProcedure
        sqlCmd.CommandText = "ps_cleartables"
        sqlCmd.ExecuteNonQuery()

        sqlCmd.CommandText = "INSERT INTO [WorldSkill] (ID, [Key], Title) VALUES (@ID, @Key, @Title)"
        sqlCmd.CommandType = CommandType.Text

        ' The three parameters are added once as DBNull, and each loop pass only sets their values
        ' before running the same statement again.
        sqlCmd.Parameters.AddWithValue("@ID", DBNull.Value)
        sqlCmd.Parameters.AddWithValue("@Key", DBNull.Value)
        sqlCmd.Parameters.AddWithValue("@Title", DBNull.Value)

        For Each s As CSkill In Me.World.Skills.Skills
            ' CInt throws InvalidCastException for a skill whose BaseID is not numeric.
            sqlCmd.Parameters(0).Value = CInt(s.BaseID)
            sqlCmd.Parameters(1).Value = s.Key
            sqlCmd.Parameters(2).Value = s.Title

            sqlCmd.ExecuteNonQuery()
        Next

        For Each charr As CWorldChar In Me.World.WorldChar
            If charr.Account <> "" Then


                sqlCmd.CommandText = "INSERT INTO [WORLDCHAR] (UID, Account, Color, P, Title, OStr, Oint, ODex, Str, [Int], Dex, Name, Race) VALUES (@UID, @Account, @Color, @P, @Title, @Ostr, @OInt, @ODex, @Str, @Int, @Dex, @Name, @Race)"
                ' The parameters are cleared each time because the previous statement used
                ' different names.
                sqlCmd.Parameters.Clear()
                sqlCmd.Parameters.AddWithValue("@UID", charr.Serial)
                sqlCmd.Parameters.AddWithValue("@Account", charr.Account)


                sqlCmd.Parameters.AddWithValue("@Color", charr.Color & "")
                sqlCmd.Parameters.AddWithValue("@P", charr.P.ToString())
                sqlCmd.Parameters.AddWithValue("@Title", charr.Title & "")
                sqlCmd.Parameters.AddWithValue("@Ostr", CInt(charr.OStr))
                sqlCmd.Parameters.AddWithValue("@OInt", CInt(charr.OInt))
                sqlCmd.Parameters.AddWithValue("@ODex", CInt(charr.ODex))

                ' CShort throws OverflowException when a sum falls outside -32768 to 32767, e.g.
                ' base 32000 with modifier 1000.
                sqlCmd.Parameters.AddWithValue("@Str", CInt(CShort(charr.OStr + charr.ModStr)))
                sqlCmd.Parameters.AddWithValue("@Int", CInt(CShort(charr.OInt + charr.ModInt)))
                sqlCmd.Parameters.AddWithValue("@Dex", CInt(CShort(charr.ODex + charr.ModDex)))
                sqlCmd.Parameters.AddWithValue("@Name", charr.Name & "")
                sqlCmd.Parameters.AddWithValue("@Race", charr.Tag("race") & "")

                sqlCmd.ExecuteNonQuery()



                sqlCmd.Parameters.Clear()

                Dim i As Integer
                ' Skill slots 0 to 54 are checked, and only values above zero are stored.
                For i = 0 To 54
                    If charr.Skills(i) > 0 Then
                        sqlCmd.CommandText = "INSERT INTO WorldCharSkill (UID,SkillID,SkillValue) VALUES (@UID, @SkillID, @SkillValue)"
                        sqlCmd.Parameters.Clear()
                        sqlCmd.Parameters.AddWithValue("@UID", charr.Serial)
                        sqlCmd.Parameters.AddWithValue("@SkillID", i)
                        sqlCmd.Parameters.AddWithValue("@SkillValue", charr.Skills(i))
                        sqlCmd.ExecuteNonQuery()
                    End If
                Next

                sqlCmd.CommandText = "INSERT INTO WorldTag (UID, TagName, TagValue) VALUES (@UID, @TagName, @TagValue)"

                sqlCmd.Parameters.Clear()
                sqlCmd.Parameters.AddWithValue("@UID", DBNull.Value)
                sqlCmd.Parameters.AddWithValue("@TagName", DBNull.Value)
                sqlCmd.Parameters.AddWithValue("@TagValue", DBNull.Value)

                Dim ta As CTag
                For Each ta In charr.Tags
                    sqlCmd.Parameters(0).Value = charr.Serial
                    sqlCmd.Parameters(1).Value = ta.Name

                    ' Hex tag values are stored as their numeric value; all other values are
                    ' stored as text.
                    If IsHexaDecimal(ta.Value) Then
                        sqlCmd.Parameters(2).Value = HexaToNumeric(ta.Value)
                    Else
                        sqlCmd.Parameters(2).Value = ta.Value
                    End If

                    sqlCmd.ExecuteNonQuery()
                Next

            End If
        Next

        sqlConnection.Close()
    End Sub

    ''' <summary>
    ''' Forwards every message raised by World to the console.
    ''' </summary>
    Private Sub World_LogEvent(ByVal message As String) Handles World.LogEvent
        Console.WriteLine(message)
    End Sub

    ''' <summary>
    ''' Writes an HTML list of faculties grouped under six headings, all driven by defnames. nbfac
    ''' gives the count, NAMEGROUPi the heading of group i, F_GROUPj the group of faculty j, and
    ''' F_NAMEj its name. Within a group, faculties appear in order of j.
    ''' </summary>
    Private Sub FacultesReport()
        Dim fileNumber As Integer
        fileNumber = FreeFile()

        FileOpen(fileNumber, Environment.CurrentDirectory & "\Export\Facultes.html", OpenMode.Output)


        PrintLine(fileNumber, "<html>")
        PrintLine(fileNumber, "<head></head>")
        PrintLine(fileNumber, "<body>")


        Dim nbfac, i, j, compteur As Integer
        Dim NameCategory, namef As String
        Dim niv1, niv2, niv3, niv4, niv5, F_Group As Integer
        nbfac = CInt(GetDefnameValue("nbfac"))
        For i = 1 To 6
            NameCategory = ASCII2Unicode(GetDefnameValue("NAMEGROUP" & i))
            PrintLine(fileNumber, "<h2>" & NameCategory & "</h2>")

            For j = 1 To nbfac

                ' A missing F_GROUP defname gives an empty string, and CInt then throws
                ' InvalidCastException, which ends the report.
                F_Group = CInt(GetDefnameValue("F_GROUP" & j))


                If F_Group = i Then
                    namef = ASCII2Unicode(GetDefnameValue("F_NAME" & j))
                    niv1 = CInt(GetDefnameValue("F_LVLMAX" & j & "_1"))
                    niv2 = CInt(GetDefnameValue("F_LVLMAX" & j & "_2"))
                    niv3 = CInt(GetDefnameValue("F_LVLMAX" & j & "_3"))
                    niv4 = CInt(GetDefnameValue("F_LVLMAX" & j & "_4"))
                    niv5 = CInt(GetDefnameValue("F_LVLMAX" & j & "_5"))

                    compteur = CInt(GetDefnameValue("F_FACULTES" & j & "_LVL1"))
                    compteur = CInt(GetDefnameValue("F_FACULTES" & j & "_LVL2"))
                    compteur = CInt(GetDefnameValue("F_FACULTES" & j & "_LVL3"))
                    compteur = CInt(GetDefnameValue("F_FACULTES" & j & "_LVL4"))
                    compteur = CInt(GetDefnameValue("F_FACULTES" & j & "_LVL5"))

                    PrintLine(fileNumber, namef & "<br>")

                End If


            Next
        Next


        PrintLine(fileNumber, "</body>")
        PrintLine(fileNumber, "</html>")
        FileClose(fileNumber)
    End Sub
End Class
