' Reads a script file made of bracketed sections, line by line, and turns the sections into world
' definitions: items, characters, areas and rooms, skill menus, item templates, skills, skill
' classes, functions and defnames. Each header line first hands any object still being built to
' FlushObjBuffer, which adds it to the matching World collection and clears the buffer. The header
' then starts a new object when its section kind is one that is kept. Body lines go to whichever
' buffer is set: plain lines become properties through r_WriteVal, a line whose first part is "on"
' opens an event, and the lines after it become that event's body. Load sets World before any
' flush and flushes once more after the loop so the last section is not lost.
Namespace Scripts
Public Class CScriptFileReader
    ''' <summary>
    ''' Kind of section the current line belongs to. It switches to ObjEvent after the first "on"
    ''' line of an object. On a new reader it starts at ItemDef (0), so lines before the first
    ''' header reach no buffer and are not read as defnames.
    ''' </summary>
    Dim part As ePart
    ''' <summary>
    ''' Buffers for the object whose section is being read. Every header empties all of them before
    ''' setting at most one, so at most one is non-null at a time and body lines reach only that
    ''' object.
    ''' </summary>
    Dim itm As CItemDef = Nothing
    Dim Ch As CChardef = Nothing
    Dim Area As CAreaDef = Nothing
    Dim SkillMenu As CSkillMenu = Nothing
    Dim Template As CItemTemplate = Nothing
    Dim Skill As CSkill = Nothing
    Dim SkillClass As CSkillClass = Nothing

    ''' <summary>
    ''' Function being collected. Unlike the other buffers, it also records the first and last line
    ''' numbers of its section.
    ''' </summary>
    Dim f As CFunction = Nothing
    ''' <summary>
    ''' Receives every flushed object; Load sets it on each call, before the first flush.
    ''' </summary>
    Dim World As CWorld


    ''' <summary>
    ''' Adds each non-null buffer to its World collection and sets it back to Nothing, so a second
    ''' call in a row adds nothing. LineNumber is used only for a pending function: it becomes lEnd,
    ''' which is the line number of the next header, or the count of lines read when called after
    ''' the loop.
    ''' </summary>
    Private Sub FlushObjBuffer(ByVal LineNumber As Integer)
        ' Gestione Vecchio Oggetto
        If Not (itm Is Nothing) Then
            World.Items.Add(itm)
            itm = Nothing
        End If
        If Not (Ch Is Nothing) Then
            World.Chars.Add(Ch)
            Ch = Nothing
        End If
        If Not (Area Is Nothing) Then
            World.Areas.Add(Area)
            Area = Nothing
        End If
        If Not (SkillMenu Is Nothing) Then
            World.SkillMenus.Add(SkillMenu)
            SkillMenu = Nothing
        End If
        If Not (Template Is Nothing) Then
            World.ItemsTemplate.Add(Template)
            Template = Nothing
        End If
        If Not (Skill Is Nothing) Then
            World.Skills.Add(Skill)
            Skill = Nothing
        End If
        If Not (SkillClass Is Nothing) Then
            World.SkillClass.Add(SkillClass)
            SkillClass = Nothing
        End If
        If Not (f Is Nothing) Then
            f.lEnd = LineNumber
            World.Server.AddFunction(f)
            f = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Reads FilePath up to its end or up to an [eof] header and stamps each object it creates with
    ''' ScriptFile. i is the 1-based number of the line just read; it is passed to r_WriteVal and
    ''' stored in function ranges.
    ''' </summary>
    Public Sub Load(ByVal ScriptFile As CScriptFile, ByVal xWorld As CWorld, ByVal FilePath As String)
        Dim sIn As String
        Dim sLineIn As String
        Dim h As Integer
        Dim i As Integer

        World = xWorld

        ' Uses the Visual Basic runtime's numbered file handles. The Finally closes the handle
        ' even when a parse step throws, and also after an early exit on [eof].
        h = FreeFile()
        FileOpen(h, FilePath, OpenMode.Input)
        Try

        Do While Not EOF(h)
            sIn = LineInput(h)
            i = i + 1
            ' Header detection and the section kind use the trimmed, lower-cased line with
            ' comments removed. Values handed on to objects are taken again from sIn, so they keep
            ' their original case.
            sLineIn = Common.RemoveComments(sIn.Trim.ToLower)

            Dim sFirstPart As String = Common.FirstPart(sLineIn)
            Dim sFirstPartLow As String = sFirstPart.ToLower


            ' A header ends the section before it, so the flush must happen before the select
            ' replaces a buffer; otherwise the previous object would be overwritten and never
            ' added to World.
            If sLineIn.StartsWith("[") Then
                FlushObjBuffer(i)      'End Function If any...

                ' Labels are compared for equality with the first part of the line. Named kinds
                ' end without a bracket, such as "[itemdef", while labels like "[resources]"
                ' include it and match only when the first part carries the closing bracket.
                Select Case sFirstPartLow
                    Case "[itemdef"
                        itm = New CItemDef
                        itm.ScriptFile = ScriptFile
                        ' The offset 8 is the length of "[itemdef", so what remains is the name:
                        ' "[ITEMDEF Sword]" gives " Sword]", then "sword" after the bracket is
                        ' removed, the text is trimmed and it is lower-cased.
                        itm.BaseID = Common.RemoveComments(sIn).Trim.Substring(8).Replace("]", "").Trim.ToLower

                        part = ePart.ItemDef

                    Case "[chardef"
                        Ch = New CChardef
                        Ch.ScriptFile = ScriptFile
                        Ch.BaseID = Common.RemoveComments(sIn).Trim.Substring(8).Replace("]", "").Trim.ToLower
                        part = ePart.CharDef

                    Case "[defname"
                        part = ePart.Defname

                    Case "[function"
                        f = New CFunction
                        part = ePart.Function
                        f.ScriptFile = ScriptFile
                        ' Unlike the other ids, the function name keeps its original case; the
                        ' offset 9 is the length of "[function". lBegin holds the header's line
                        ' number.
                        f.Name = Common.RemoveComments(sIn).Trim.Substring(9).Replace("]", "").Trim 'Name
                        f.lBegin = i

                        part = ePart.Function

                    ' Menu through Obscene get their own part value but, like Others, create no
                    ' buffer. Their body lines therefore fall through every check below and are
                    ' skipped.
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
                        SkillClass = New CSkillClass(ScriptFile)
                        SkillClass.ScriptFile = ScriptFile
                        SkillClass.BaseID = Common.RemoveComments(sIn).Trim.Substring(11).Replace("]", "").Trim.ToLower
                        part = ePart.SkillClass

                    Case "[skillmenu"
                        SkillMenu = New CSkillMenu
                        SkillMenu.ScriptFile = ScriptFile
                        SkillMenu.BaseID = Common.RemoveComments(sIn).Trim.Substring(10).Replace("]", "").Trim.ToLower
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
                        Area = New CAreaDef
                        Area.ScriptFile = ScriptFile
                        ' Room and area headers build the same type, and IsRoom is the only
                        ' difference between them.
                        Area.IsRoom = True
                        Area.BaseID = Common.RemoveComments(sIn).Trim.Substring(8).Replace("]", "").Trim.ToLower
                        part = ePart.AreaDef

                    Case "[areadef"
                        Area = New CAreaDef
                        Area.ScriptFile = ScriptFile
                        Area.IsRoom = False
                        Area.BaseID = Common.RemoveComments(sIn).Trim.Substring(8).Replace("]", "").Trim.ToLower
                        part = ePart.AreaDef


                    Case "[skill"
                        Skill = New CSkill
                        Skill.ScriptFile = ScriptFile
                        ' The offset 7 is one more than the six characters of "[skill", so the
                        ' character after the keyword is dropped too: "[SKILL 5]" gives "5]" and
                        ' then "5".
                        Skill.BaseID = Common.RemoveComments(sIn).Trim.Substring(7).Replace("]", "").Trim.ToLower
                        part = ePart.Skill

                    Case "[spell"
                        part = ePart.Others

                    Case "[regiontype"
                        part = ePart.Others

                    Case "[advance]"
                        part = ePart.Others

                    Case "[template"
                        Template = New CItemTemplate
                        Template.ScriptFile = ScriptFile
                        Template.BaseID = Common.RemoveComments(sIn).Trim.Substring(9).Replace("]", "").Trim.ToLower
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

                    Case "[eof]"
                        ' Stops reading. The Finally still closes the file, and the flush after
                        ' the loop still adds the open section.
                        Exit Do

                    Case "[comment"
                        part = ePart.Others

                    Case "[multidef"
                        part = ePart.Others

                    Case Else
                        part = ePart.Others
                        ' Unknown headers are logged by their first part. Their body lines are
                        ' then ignored, since every buffer is empty and part is not Defname.
                        World.Server.LogLine(sFirstPartLow)
                End Select

            Else
                ' Items accept events. Once part becomes ObjEvent it stays there until the next
                ' header, so any property line after the first "on" line is stored as event text
                ' instead of being passed to r_WriteVal.
                If Not (itm Is Nothing) Then
                    If sFirstPartLow = "on" Then
                        part = ePart.ObjEvent
                        Dim CEv As New CEvent
                        ' This drops the first three characters of the trimmed line, the "on" keyword
                        ' and the one character after it, and keeps the rest as the event name.
                        CEv.Name = Mid(sIn.Trim, 4) 'Name
                        itm.Events.Add(CEv)
                    Else
                        If part = ePart.ObjEvent Then
                            Dim NewEvent As CEvent
                            NewEvent = itm.Events(itm.Events.Count - 1)
                            ' Event bodies keep the original line, comments and blank lines
                            ' included, with each tab widened to two spaces. The last event in the
                            ' list is the one opened most recently.
                            NewEvent.Lines.Add(sIn.Replace(CType(vbTab, String), "  "))
                        Else
                            If part = ePart.ItemDef Then
                                ' Blank lines are skipped. r_WriteVal gets the trimmed,
                                ' original-case line with comments removed, together with the
                                ' current line number.
                                If Not (sLineIn.Trim = "") Then
                                    'Item
                                    itm.r_WriteVal(Common.RemoveComments(sIn.Trim), i)
                                End If
                            End If
                        End If
                    End If
                End If

                ' Function bodies are stored as read: untrimmed, with comments and blank lines.
                ' There is no "on" handling here, so every line of the section is kept.
                If Not (f Is Nothing) Then
                    If part = ePart.Function Then
                        f.Lines.Add(sIn)
                    End If
                End If

                ' Skills, skill classes, areas, skill menus and characters follow the same pattern
                ' as items, each checked against its own section part.
                If Not (Skill Is Nothing) Then
                    If sFirstPartLow = "on" Then
                        part = ePart.ObjEvent
                        Dim CEv As New CEvent
                        CEv.Name = Mid(sIn.Trim, 4) 'Name
                        Skill.Events.Add(CEv)
                    Else
                        If part = ePart.ObjEvent Then
                            Dim NewEvent As CEvent
                            NewEvent = Skill.Events(Skill.Events.Count - 1)
                            NewEvent.Lines.Add(sIn.Replace(CType(vbTab, String), "  "))
                        Else
                            If part = ePart.Skill Then
                                If Not (sLineIn.Trim = "") Then
                                    Skill.r_WriteVal(Common.RemoveComments(sIn.Trim), i)
                                End If
                            End If
                        End If
                    End If
                End If

                If Not (SkillClass Is Nothing) Then
                    If sFirstPartLow = "on" Then
                        part = ePart.ObjEvent
                        Dim CEv As New CEvent
                        CEv.Name = Mid(sIn.Trim, 4) 'Name
                        SkillClass.Events.Add(CEv)
                    Else
                        If part = ePart.ObjEvent Then
                            Dim NewEvent As CEvent
                            NewEvent = SkillClass.Events(SkillClass.Events.Count - 1)
                            NewEvent.Lines.Add(sIn.Replace(CType(vbTab, String), "  "))
                        Else
                            If part = ePart.SkillClass Then
                                If Not (sLineIn.Trim = "") Then
                                    SkillClass.r_WriteVal(Common.RemoveComments(sIn.Trim), i)
                                End If
                            End If
                        End If
                    End If
                End If

                If Not (Area Is Nothing) Then
                    If sFirstPartLow = "on" Then
                        part = ePart.ObjEvent
                        Dim CEv As New CEvent
                        CEv.Name = Mid(sIn.Trim, 4) 'Name
                        Area.Events.Add(CEv)
                    Else
                        If part = ePart.ObjEvent Then
                            Dim NewEvent As CEvent
                            NewEvent = Area.Events(Area.Events.Count - 1)
                            NewEvent.Lines.Add(sIn.Replace(CType(vbTab, String), "  "))
                        Else
                            If part = ePart.AreaDef Then
                                If Not (sLineIn.Trim = "") Then
                                    Area.r_WriteVal(Common.RemoveComments(sIn.Trim), i)
                                End If
                            End If
                        End If
                    End If
                End If

                If Not (SkillMenu Is Nothing) Then
                    If sFirstPartLow = "on" Then
                        part = ePart.ObjEvent
                        Dim CEv As New CEvent
                        CEv.Name = Mid(sIn.Trim, 4) 'Name
                        SkillMenu.Events.Add(CEv)
                    Else
                        If part = ePart.ObjEvent Then
                            Dim NewEvent As CEvent
                            NewEvent = SkillMenu.Events(SkillMenu.Events.Count - 1)
                            NewEvent.Lines.Add(sIn.Replace(CType(vbTab, String), "  "))
                        Else
                            If part = ePart.SkillMenu Then
                                If Not (sLineIn.Trim = "") Then
                                    SkillMenu.r_WriteVal(Common.RemoveComments(sIn.Trim), i)
                                End If
                            End If
                        End If
                    End If
                End If

                If Not (Ch Is Nothing) Then
                    If sFirstPartLow = "on" Then
                        part = ePart.ObjEvent
                        Dim CEv As New CEvent
                        CEv.Name = Mid(sIn.Trim, 4) 'Name
                        Ch.Events.Add(CEv)
                    Else
                        If part = ePart.ObjEvent Then
                            Dim NewEvent As CEvent
                            NewEvent = Ch.Events(Ch.Events.Count - 1)
                            NewEvent.Lines.Add(sIn.Replace(CType(vbTab, String), "  "))
                        Else
                            If part = ePart.CharDef Then
                                If Not (sLineIn.Trim = "") Then
                                    'Char
                                    Ch.r_WriteVal(Common.RemoveComments(sIn.Trim), i)
                                End If
                            End If
                        End If
                    End If
                End If

                ' Templates take no events; every non-blank line of their section goes to
                ' r_WriteVal.
                If Not (Template Is Nothing) Then
                    If part = ePart.Template Then
                        If Not (sLineIn.Trim = "") Then
                            'Template
                            Template.r_WriteVal(Common.RemoveComments(sIn.Trim), i)
                        End If
                    End If
                End If

                If part = ePart.Defname And sLineIn <> "" Then
                    ' InStr returns a position, or 0 when the text is absent. Or on these integers
                    ' is nonzero whenever any separator is found, which counts as True. Lines with
                    ' no space, "=" or tab are skipped.
                    If InStr(sLineIn, " ") Or InStr(sLineIn, "=") Or InStr(sLineIn, vbTab) Then
                        Dim d As New CDefname
                        ' CNameValue gets the trimmed, original-case line rather than the
                        ' comment-stripped one, and supplies the name and value stored in the new
                        ' defname.
                        Dim nv As New CNameValue(sIn.Trim)
                        d.Name = nv.Name
                        d.Value = nv.Value
                        World.DefNames.Add(d)
                    End If
                End If
            End If

        Loop

        Finally
            FileClose(h)
        End Try
        ' Adds the object of the last section, since no header follows it. For a function, lEnd
        ' becomes the number of the last line read.
        FlushObjBuffer(i)      'End Function If any...

    End Sub


    ''' <summary>
    ''' Section kinds held in part. The numbers are set explicitly, and ItemDef being 0 makes it the
    ''' starting value on a new reader.
    ''' </summary>
    Private Enum ePart
        ItemDef = 0
        ObjEvent = 1
        CharDef = 2
        Defname = 3
        Others = 4
        [Function] = 5
        Dialog = 6
        Menu = 7
        SkillMenu = 8
        TypeDef = 9
        Book = 10
        Runes = 11
        Events = 12
        Plevel = 13
        Resources = 14
        Defmessage = 15
        Obscene = 16
        AreaDef = 17
        Template = 18
        Skill = 19
        SkillClass = 20
    End Enum

End Class
End Namespace
