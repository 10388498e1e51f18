''' <summary>
''' Reads a sectioned script file and turns its bracketed sections into definition objects that it
''' adds to the shared CWorld. Load walks the file one line at a time. A line starting with "["
''' first hands every pending object to World and then opens a new one, while other lines feed the
''' pending object's properties, its ON event blocks, a function body or a defname table. The
''' private part field records which kind of section is open and whether an ON block has started,
''' and it decides where each later line goes. The constructor sets FullPath and World before
''' calling Load, since Load reads both. SaveAs writes World's character and item definitions back
''' out as script text.
''' </summary>
Public Class CScriptFile
    Inherits CScriptObj
    Public FullPath As System.IO.FileInfo
    ''' <summary>
    ''' Kind of the section being read. It switches to ObjEvent at the first ON line, so later lines
    ''' become event body lines instead of properties until the next header resets it.
    ''' </summary>
    Private part As ePart
    Public World As CWorld

    ''' <summary>
    ''' Section kinds Load can be in. Some kinds have their own branch in Load, while the rest only
    ''' mark a header whose lines are skipped, and Others covers every header Load does not know.
    ''' </summary>
    Private Enum ePart
        ItemDef
        ObjEvent
        CharDef
        Defname
        Others
        [Function]
        Dialog
        Menu
        SkillMenu
        TypeDef
        Book

        Runes
        Events
        Plevel
        Resources
        Defmessage
        Obscene
        AreaDef
        Template
        Skill
        SkillClass
    End Enum
    ''' <summary>
    ''' Parses the file into World. At most one of the builder locals (ItemDef, CharDef, AreaDef,
    ''' SkillMenu, ItemTemplate, Skill, SkillClass, script) is non-null at a time, because every
    ''' header flushes them all before creating at most one. Each object is added to World when the
    ''' next header or the end of the file is reached.
    ''' </summary>
    Public Sub Load()
        Dim script As CFunction = Nothing
        Dim i As Integer, lCount As Integer
        Dim line As String, tmp As String
        Dim sTmp As String
        Dim ItemDef As CItemDef = Nothing
        Dim CharDef As CChardef = Nothing
        Dim AreaDef As CAreaDef = Nothing
        Dim SkillMenu As CSkillMenu = Nothing
        Dim ItemTemplate As CItemTemplate = Nothing
        Dim Skill As CSkill = Nothing
        Dim SkillClass As CSkillClass = Nothing

        i = FreeFile()
        ' Opens the file by a free VB file number for sequential line reads. The Finally block
        ' below closes it even when parsing throws.
        FileOpen(i, FullPath.FullName, OpenMode.Input, , , -1)
        Try
        Do Until EOF(i)
            line = LineInput(i)
            lCount += 1
            ' tmp is the trimmed, lowercased, comment-free line, used only for matching and blank
            ' checks. Values passed on to objects are taken again from the original line, so they
            ' keep their case unless lowercased on purpose.
            tmp = RemoveComments(line.Trim.ToLower)
            sTmp = FirstPart(tmp).ToLower
            ' Only the first character decides between a section header and a body line.
            Select Case Left(tmp, 1)
                Case "["
                    ' Flushes whatever the previous section built. This has to happen before the
                    ' new section object is created, or that object would be added under the old
                    ' section.
                    If Not ItemDef Is Nothing Then
                        World.Items.Add(ItemDef)
                        ItemDef = Nothing
                    End If
                    If Not CharDef Is Nothing Then
                        World.Chars.Add(CharDef)
                        CharDef = Nothing
                    End If
                    If Not AreaDef Is Nothing Then
                        World.Areas.Add(AreaDef)
                        AreaDef = Nothing
                    End If
                    If Not SkillMenu Is Nothing Then
                        World.SkillMenus.Add(SkillMenu)
                        SkillMenu = Nothing
                    End If
                    If Not ItemTemplate Is Nothing Then
                        World.ItemsTemplate.Add(ItemTemplate)
                        ItemTemplate = Nothing
                    End If
                    If Not Skill Is Nothing Then
                        World.Skills.Add(Skill)
                        Skill = Nothing
                    End If
                    If Not SkillClass Is Nothing Then
                        ' Grows World.SkillClass by one slot, keeping its contents, and stores the
                        ' class in the new last slot. For example, a length of 3 becomes 4 and the
                        ' class goes to index 3.
                        ReDim Preserve World.SkillClass(World.SkillClass.Length)
                        World.SkillClass(UBound(World.SkillClass)) = SkillClass
                        SkillClass = Nothing
                    End If

                    ' The function's end is set to the current line count, which is the line
                    ' number of the header that closes it. lBegin is the line number of its own
                    ' header.
                    If Not script Is Nothing Then
                        script.lEnd = lCount
                        World.Server.AddFunction(script)
                        script = Nothing
                    End If
                    ' The cases compare against the header keyword without its argument. Headers
                    ' that never carry an argument, such as "[resources]", are matched with the
                    ' closing bracket included.
                    Select Case sTmp
                        Case "[itemdef"
                            ItemDef = New CItemDef
                            ItemDef.ScriptFile = Me
                            ' The Substring offset equals the length of the keyword, so "[ITEMDEF
                            ' i_sword]" becomes " i_sword]", then "i_sword" after the bracket is
                            ' removed, trimmed and lowercased. The other BaseID lines follow the
                            ' same pattern with their own keyword lengths (9, 10, 11, 7).
                            ItemDef.BaseID = RemoveComments(line).Trim.Substring(8).Replace("]", "").Trim.ToLower
                            part = ePart.ItemDef
                        Case "[chardef"
                            CharDef = New CChardef
                            CharDef.ScriptFile = Me
                            CharDef.BaseID = RemoveComments(line).Trim.Substring(8).Replace("]", "").Trim.ToLower
                            part = ePart.CharDef
                        Case "[defname"
                            part = ePart.Defname
                        Case "[function"
                            script = New CFunction
                            part = ePart.Function
                            script.ScriptFile = Me
                            ' The function name keeps its original case, unlike the BaseIDs, which
                            ' are lowercased.
                            script.Name = RemoveComments(line).Trim.Substring(9).Replace("]", "").Trim
                            script.lBegin = lCount
                            part = ePart.Function
                        Case "[menu"
                            part = ePart.Menu
                        Case "[dialog"
                            part = ePart.Dialog
                        Case "[typedef"
                            part = ePart.TypeDef
                        Case "[book"
                            part = ePart.Book
                        Case "[plevel"
                            part = ePart.Plevel
                        Case "[resources]"
                            part = ePart.Resources
                        Case "[runes]"
                            part = ePart.Runes
                        Case "[events"
                            part = ePart.Events
                        Case "[defmessage"
                            part = ePart.Defmessage
                        Case "[obscene]"
                            part = ePart.Obscene
                        Case "[skillclass"
                            SkillClass = New CSkillClass(Me)
                            SkillClass.ScriptFile = Me
                            SkillClass.BaseID = RemoveComments(line).Trim.Substring(11).Replace("]", "").Trim.ToLower
                            part = ePart.SkillClass
                        Case "[skillmenu"
                            SkillMenu = New CSkillMenu
                            SkillMenu.ScriptFile = Me
                            SkillMenu.BaseID = RemoveComments(line).Trim.Substring(10).Replace("]", "").Trim.ToLower
                            part = ePart.SkillMenu

                        Case "[typedefs]"
                            part = ePart.Others
                        Case "[newbie"
                            part = ePart.Others
                        Case "[nototitles]"
                            part = ePart.Others
                        Case "[regionresource"
                            part = ePart.Others
                        Case "[speech"
                            part = ePart.Others
                        Case "[roomdef"
                            AreaDef = New CAreaDef
                            AreaDef.ScriptFile = Me
                            AreaDef.IsRoom = True
                            AreaDef.BaseID = RemoveComments(line).Trim.Substring(8).Replace("]", "").Trim.ToLower
                            part = ePart.AreaDef

                        Case "[areadef"
                            AreaDef = New CAreaDef
                            AreaDef.ScriptFile = Me
                            AreaDef.IsRoom = False
                            AreaDef.BaseID = RemoveComments(line).Trim.Substring(8).Replace("]", "").Trim.ToLower
                            part = ePart.AreaDef

                        Case "[skill"
                            Skill = New CSkill
                            Skill.ScriptFile = Me
                            Skill.BaseID = RemoveComments(line).Trim.Substring(7).Replace("]", "").Trim.ToLower
                            part = ePart.Skill
                        Case "[spell"
                            part = ePart.Others
                        Case "[regiontype"
                            part = ePart.Others
                        Case "[advance]"
                            part = ePart.Others
                        Case "[template"
                            ItemTemplate = New CItemTemplate
                            ItemTemplate.ScriptFile = Me
                            ItemTemplate.BaseID = RemoveComments(line).Trim.Substring(9).Replace("]", "").Trim.ToLower
                            part = ePart.Template
                        Case "[typedefs"
                            part = ePart.Others
                        Case "[names"
                            part = ePart.Others
                        Case "[spawn"
                            part = ePart.Others
                        Case "[starts]"
                            part = ePart.Others
                        Case "[moongates]"
                            part = ePart.Others
                        Case "[teleporters]"
                            part = ePart.Others

                        ' Stops reading at an EOF marker. The rest of the file is ignored, but the
                        ' pending objects are still flushed after the loop.
                        Case "[eof]"
                            Exit Do
                        Case "[comment"
                            part = ePart.Others

                        ' Any unknown header sets Others. No builder is pending at this point, so
                        ' the lines of that section fall through every branch below and are
                        ' dropped.
                        Case Else
                            part = ePart.Others
                    End Select
                Case Else
                    ' Body lines go to whichever builder is pending. Each builder uses the same
                    ' pattern: properties come first, then ON blocks.
                    If Not ItemDef Is Nothing Then
                        Select Case sTmp
                            ' An ON line starts a new event on the current object and switches
                            ' part to ObjEvent. From then on, this section's lines are event body
                            ' lines and never property writes.
                            Case "on"
                                part = ePart.ObjEvent
                                Dim e As New CEvent
                                ' The name is cut from the raw line after its first three
                                ' characters. For example, "ON=@Create" gives "@Create", keeping
                                ' its original case.
                                e.Name = line.Substring(3, Len(line) - 3)
                                ItemDef.Events.Add(e)
                            Case Else
                                ' Appends the line to the most recently opened event, replacing
                                ' tabs with two spaces. Blank lines are kept as part of the event
                                ' body.
                                If part = ePart.ObjEvent Then
                                    Dim ev As CEvent
                                    ev = ItemDef.Events.Item(ItemDef.Events.Count - 1)
                                    ev.Lines.Add(line.Replace(vbTab, "  "))
                                Else
                                    If part = ePart.ItemDef Then
                                        ' Skips empty lines. An empty string compares equal to
                                        ' Nothing in VB. The property line goes to r_WriteVal
                                        ' trimmed and comment-free but in its original case,
                                        ' together with its line number.
                                        If Not tmp.Trim = Nothing Then
                                            ItemDef.r_WriteVal(RemoveComments(line.Trim), lCount)
                                        End If
                                    End If
                                End If
                        End Select
                    End If

                    If Not script Is Nothing Then
                        If part = ePart.Function Then
                            ' Function bodies keep every raw line unchanged, including blank and
                            ' indented ones, so the line count from lBegin to lEnd matches the
                            ' file.
                            script.Lines.Add(line)
                        End If
                    End If

                    If Not Skill Is Nothing Then
                        Select Case sTmp
                            Case "on"
                                part = ePart.ObjEvent
                                Dim e As New CEvent
                                e.Name = line.Substring(3, Len(line) - 3)
                                Skill.Events.Add(e)
                            Case Else
                                If part = ePart.ObjEvent Then
                                    Dim ev As CEvent
                                    ev = Skill.Events.Item(Skill.Events.Count - 1)
                                    ev.Lines.Add(line.Replace(vbTab, "  "))
                                Else
                                    If part = ePart.Skill Then
                                        If Not tmp.Trim = Nothing Then
                                            Skill.r_WriteVal(RemoveComments(line.Trim), lCount)
                                        End If
                                    End If
                                End If
                        End Select
                    End If

                    If Not SkillClass Is Nothing Then
                        Select Case sTmp
                            Case "on"
                                part = ePart.ObjEvent
                                Dim e As New CEvent
                                e.Name = line.Substring(3, Len(line) - 3)
                                SkillClass.Events.Add(e)
                            Case Else
                                If part = ePart.ObjEvent Then
                                    Dim ev As CEvent
                                    ev = SkillClass.Events.Item(SkillClass.Events.Count - 1)
                                    ev.Lines.Add(line.Replace(vbTab, "  "))
                                Else
                                    If part = ePart.SkillClass Then
                                        If Not tmp.Trim = Nothing Then
                                            SkillClass.r_WriteVal(RemoveComments(line.Trim), lCount)
                                        End If
                                    End If
                                End If
                        End Select
                    End If


                    If Not AreaDef Is Nothing Then
                        Select Case sTmp
                            Case "on"
                                part = ePart.ObjEvent
                                Dim e As New CEvent
                                e.Name = line.Substring(3, Len(line) - 3)
                                AreaDef.Events.Add(e)
                            Case Else
                                If part = ePart.ObjEvent Then
                                    Dim ev As CEvent
                                    ev = AreaDef.Events.Item(AreaDef.Events.Count - 1)
                                    ev.Lines.Add(line.Replace(vbTab, "  "))
                                Else
                                    If part = ePart.AreaDef Then
                                        If Not tmp.Trim = Nothing Then
                                            AreaDef.r_WriteVal(RemoveComments(line.Trim), lCount)
                                        End If
                                    End If
                                End If
                        End Select
                    End If

                    If Not SkillMenu Is Nothing Then
                        Select Case sTmp
                            Case "on"
                                part = ePart.ObjEvent
                                Dim e As New CEvent
                                e.Name = line.Substring(3, Len(line) - 3)
                                SkillMenu.Events.Add(e)
                            Case Else
                                If part = ePart.ObjEvent Then
                                    Dim ev As CEvent
                                    ev = SkillMenu.Events.Item(SkillMenu.Events.Count - 1)
                                    ev.Lines.Add(line.Replace(vbTab, "  "))
                                Else
                                    If part = ePart.SkillMenu Then
                                        If Not tmp.Trim = Nothing Then
                                            SkillMenu.r_WriteVal(RemoveComments(line.Trim), lCount)
                                        End If
                                    End If
                                End If
                        End Select
                    End If

                    If Not CharDef Is Nothing Then
                        Select Case sTmp
                            Case "on"
                                part = ePart.ObjEvent
                                Dim e As New CEvent
                                e.Name = line.Substring(3, Len(line) - 3)
                                CharDef.Events.Add(e)
                            Case Else
                                If part = ePart.ObjEvent Then
                                    Dim ev As CEvent
                                    ev = CharDef.Events.Item(CharDef.Events.Count - 1)
                                    ev.Lines.Add(line.Replace(vbTab, "  "))
                                Else
                                    If part = ePart.CharDef Then
                                        If Not tmp.Trim = Nothing Then
                                            CharDef.r_WriteVal(RemoveComments(line.Trim), lCount)
                                        End If
                                    End If
                                End If
                        End Select
                    End If

                    ' Templates only take property lines. ON lines get no special handling here.
                    If Not ItemTemplate Is Nothing Then
                        If part = ePart.Template Then
                            If Not tmp.Trim = Nothing Then
                                ItemTemplate.r_WriteVal(RemoveComments(line.Trim), lCount)
                            End If
                        End If
                    End If

                    ' Defname entries need a separator. In VB, "And" with a Boolean works on both
                    ' sides, so blank lines fail the test on tmp.
                    If part = ePart.Defname And tmp <> Nothing Then
                        ' InStr returns a position, or 0 when the text is not found. "Or" combines
                        ' the three positions, so any nonzero result means a space, "=" or tab is
                        ' present. Lines without any of them are skipped.
                        If InStr(tmp, " ") Or InStr(tmp, "=") Or InStr(tmp, vbTab) Then
                            Dim df As New CDefname
                            ' CNameValue splits the trimmed, comment-free line, in its original
                            ' case, into the name and value stored in World.DefNames.
                            Dim nv As New CNameValue(RemoveComments(line).Trim)
                            df.Name = nv.Name
                            df.Value = nv.Value
                            World.DefNames.Add(df)
                        End If
                    End If
            End Select
        Loop
        Finally
        ' Closes the file number on both normal and exceptional exit. If an exception is thrown,
        ' the flush below does not run, and half-built objects are not added.
        FileClose(i)
        End Try

        ' Adds the objects of the last section, which no following header flushed. This also runs
        ' after an EOF marker ends the loop.
        If Not ItemDef Is Nothing Then
            World.Items.Add(ItemDef)
            ItemDef = Nothing
        End If
        If Not AreaDef Is Nothing Then
            World.Areas.Add(AreaDef)
            AreaDef = Nothing
        End If

        If Not ItemTemplate Is Nothing Then
            World.ItemsTemplate.Add(ItemTemplate)
            ItemTemplate = Nothing
        End If

        If Not SkillMenu Is Nothing Then
            World.SkillMenus.Add(SkillMenu)
            SkillMenu = Nothing
        End If
        If Not CharDef Is Nothing Then
            World.Chars.Add(CharDef)
            CharDef = Nothing
        End If
        If Not Skill Is Nothing Then
            World.Skills.Add(Skill)
            Skill = Nothing
        End If
        If Not SkillClass Is Nothing Then
            ReDim Preserve World.SkillClass(World.SkillClass.Length)
            World.SkillClass(UBound(World.SkillClass)) = SkillClass
            SkillClass = Nothing
        End If

        ' A function open at the end of the file gets lEnd set to the total number of lines read.
        If Not script Is Nothing Then
            script.lEnd = lCount
            World.Server.AddFunction(script)
            script = Nothing
        End If
    End Sub

    ''' <summary>
    ''' FullPath and World must be assigned before Load runs, because Load opens FullPath and fills
    ''' World. Creating the object therefore reads the whole file at once.
    ''' </summary>
    Public Sub New(ByVal path As String, ByVal sWorld As CWorld)
        Me.FullPath = New System.IO.FileInfo(path)
        Me.World = sWorld
        Me.Load()
    End Sub
    ''' <summary>
    ''' Writes a banner comment block, then the GetScript lines of every character definition and
    ''' every item definition in World, then an EOF marker. It covers all of World's entries, not
    ''' only those loaded from this file. Other World collections are not written.
    ''' </summary>
    Public Sub SaveAs(ByVal Path As String)
        Dim i As Integer
        Dim obj As CChardef
        Dim line As String
        Dim objIt As CItemDef
        Dim lineIt As String

        i = FreeFile()
        ' Output mode creates the target file or overwrites an existing one.
        FileOpen(i, Path, OpenMode.Output, OpenAccess.Write)
        PrintLine(i, "//****************************************************************************")
        PrintLine(i, "// Script by : Sample Shard / Scripter (Sample World) ©2001-2004")
        PrintLine(i, "// www.sample-shard.example")
        PrintLine(i, "//****************************************************************************")
        PrintLine(i, "//")
        For Each obj In World.Chars
            ' Each definition is preceded by a blank line and a separator comment, so a file
            ' written here can be read back by Load. Load ignores comments, and each definition's
            ' script lines presumably begin with its own header.
            PrintLine(i, "")
            PrintLine(i, "// **************************************** ")
            For Each line In obj.GetScript
                PrintLine(i, line)
            Next
        Next
        For Each objIt In World.Items
            PrintLine(i, "")
            PrintLine(i, "// **************************************** ")

            For Each lineIt In objIt.GetScript
                PrintLine(i, lineIt)
            Next
        Next
        PrintLine(i, "")
        ' Ends with the marker that makes Load stop reading.
        PrintLine(i, "[EOF]")
        FileClose(i)
    End Sub

    
End Class
