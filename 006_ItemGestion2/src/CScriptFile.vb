''' <summary>
''' Reads a text script file line by line into lists of CItemDef, CChardef and CDefname objects, and
''' writes the item and character definitions back out. Load runs a small state machine: a line
''' starting with "[" closes any open definition and sets part from the section header. Depending on
''' part, the following lines become event bodies, property or tag assignments via r_WriteVal, or
''' constant definitions. itm and Ch hold the definition being built and are pushed to Items or
''' Chars when the next header arrives or the file ends. The constructor loads at once.
''' </summary>
Public Class CScriptFile
    Inherits CScriptObj
    Public FullPath As IO.FileInfo
    Public Items As New ArrayList
    Public Chars As New ArrayList
    ''' <summary>
    ''' Holds CDefname entries, one per name/value line found in [defname sections.
    ''' </summary>
    Public DefName As New ArrayList

    Private itm As CItemDef
    Private Ch As CChardef

    ''' <summary>
    ''' Current section state. It stays ItemDefEvent or CharDefEvent until the next header, so every
    ''' later line joins the last event's body.
    ''' </summary>
    Private part As ePart

    Private Enum ePart As Integer
        ItemDef
        ItemDefEvent
        CharDef
        CharDefEvent
        Defname
        Others
    End Enum

    Public Sub Load()
        Dim fnum As Integer = FreeFile()
        FileOpen(fnum, FullPath.FullName, OpenMode.Input)
        Try
        Dim nline As Integer
        While Not EOF(fnum)
            Dim line As String = LineInput(fnum)
            nline += 1
            Dim trimmedline As String
            ' Section tests use this lowercased, tab-free, comment-stripped copy. Names and values
            ' are cut from the original line so they keep their casing.
            trimmedline = RemoveComments(line.Trim.ToLower.Replace(vbTab, ""))
            If Me.FirstPartIs(trimmedline, "[") Then
                ' Each header ends the previous block, so the definition under construction is
                ' stored before a new one starts. Both itm and Ch are cleared here, so at most one
                ' of them is open at a time.
                If Not Me.itm Is Nothing Then
                    Items.Add(itm)
                    itm = Nothing
                End If
                If Not Me.Ch Is Nothing Then
                    Chars.Add(Ch)
                    Ch = Nothing
                End If
                Dim bal As String
                bal = FirstPart(trimmedline)
                If bal = "[itemdef" Then
                    itm = New CItemDef
                    ' Substring(8) skips the eight characters of "[itemdef". For "[ITEMDEF 0eed]"
                    ' this leaves " 0eed]", which becomes "0eed" after removing "]" and trimming.
                    itm.BaseID = RemoveComments(line).Trim.Substring(8).Replace("]", "").Trim
                    part = ePart.ItemDef
                ElseIf bal = "[chardef" Then
                    Me.Ch = New CChardef
                    Me.Ch.BaseID = RemoveComments(line).Trim.Substring(8).Replace("]", "").Trim
                    part = ePart.CharDef
                ElseIf bal = "[defname" Then
                    ' A [defname header opens a constants section without creating an object.
                    ' Others leaves itm and Ch empty, so the lines that follow are ignored until
                    ' the next header.
                    part = ePart.Defname
                Else
                    part = ePart.Others
                End If
            Else
                If Not Me.itm Is Nothing Then
                    ' "on=" starts a new event, named by everything after the first three
                    ' characters of the trimmed original line, so "ON=@Click" gives "@Click".
                    If Left(trimmedline, 3) = "on=" Then
                        part = ePart.ItemDefEvent
                        Dim ev As New CEvent
                        ev.Name = line.Trim.Substring(3, Len(line.Trim) - 3)
                        itm.Events.Add(ev)

                    Else
                        If part = ePart.ItemDefEvent Then
                            ' Body lines go to the most recently added event with tabs widened to
                            ' two spaces. Comments and blank lines are kept as written.
                            Dim ev As CEvent = itm.Events(itm.Events.Count - 1)
                            ev.Lines.Add(line.Replace(vbTab, "  "))
                        ElseIf part = ePart.ItemDef Then
                            ' Blank lines outside events are skipped, and property lines are
                            ' passed on with comments stripped.
                            If Not trimmedline.Trim = "" Then
                                r_WriteVal(RemoveComments(line.Trim), nline, itm)
                            End If
                        End If
                    End If
                End If
                ' Character definitions get the same event and property handling as items.
                If Not Me.Ch Is Nothing Then
                    If Left(trimmedline, 3) = "on=" Then
                        part = ePart.CharDefEvent
                        Dim ev As New CEvent
                        ev.Name = line.Trim.Substring(3, Len(line.Trim) - 3)
                        Ch.Events.Add(ev)

                    Else
                        If part = ePart.CharDefEvent Then
                            Dim ev As CEvent = Ch.Events(Ch.Events.Count - 1)
                            ev.Lines.Add(line.Replace(vbTab, "  "))
                        ElseIf part = ePart.CharDef Then
                            If Not trimmedline.Trim = "" Then
                                r_WriteVal(RemoveComments(line.Trim), nline, Ch)
                            End If
                        End If
                    End If
                End If
                ' The constant name runs up to the first space, tab or "=", whichever comes first. For
                ' example, "dmg_low 5" gives name "dmg_low" and value "5".
                If part = ePart.Defname And trimmedline <> "" Then
                    Dim idx As Integer = line.Trim.Replace(vbTab, " ").IndexOf(" "c)
                    Dim idx2 As Integer = line.Trim.Replace(vbTab, " ").IndexOf("=")
                    If idx >= 0 Or idx2 >= 0 Then
                        Dim dn As New CDefname
                        ' This picks the earlier of the two delimiters. For "foo=5 bar", idx2 is 3
                        ' and idx is 5, so the name is "foo".
                        If idx2 >= 0 And (idx < 0 Or idx2 < idx) Then idx = idx2
                        dn.Name = line.Trim.Substring(0, idx)
                        ' GetValueAfter finds the name again and drops the delimiters before the
                        ' value, so "foo = 5" gives "5".
                        dn.Value = Me.GetValueAfter(dn.Name, line)
                        DefName.Add(dn)
                    End If
                End If
            End If
        End While
        Finally
            ' The file handle is closed even when parsing throws. The final flush below runs only
            ' when reading completes.
            FileClose(fnum)
        End Try
        ' The last definition has no following header to trigger its flush, so it is added here.
        If Not Me.itm Is Nothing Then
            Items.Add(itm)
            itm = Nothing
        End If
        If Not Me.Ch Is Nothing Then
            Chars.Add(Ch)
            Ch = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Name collects letters, digits and dots until the first space or "=". Other characters before
    ''' that point are dropped, and everything after the delimiter goes to value. For example,
    ''' "tag.color 0481" gives name "tag.color" and value "0481".
    ''' </summary>
    Private Sub r_WriteVal(ByVal line As String, ByVal linenumber As Integer, ByVal obj As CObjBase)
        Dim bName As Boolean = True
        Dim arr() As Char = line.ToCharArray
        Dim Name As String, value As String
        For Each c As Char In arr
            If (Char.IsLetter(c) Or Char.IsNumber(c) Or c = ".") And bName Then
                Name &= c.ToString
            ElseIf (c = " " Or c = "=") And bName Then
                bName = False
            ElseIf Not bName Then
                value &= c.ToString
            End If
        Next
        ' Names containing "tag." or "tag0." are stored as tags under the part after the first
        ' dot, so "tag.color" becomes tag "color". All other names go to the subclass's
        ' SetProperty.
        If InStr(Name.ToLower, "tag.") Or InStr(Name.ToLower, "tag0.") Then
            Dim str() As String = Name.Split(".")

            obj.SetTagValue(str(1), value)
        Else
            obj.SetProperty(Name, value, linenumber)
        End If
    End Sub

    ''' <summary>
    ''' The file is read immediately, so a missing path makes FileOpen throw from the constructor.
    ''' </summary>
    Public Sub New(ByVal path As String)
        FullPath = New IO.FileInfo(path)
        Me.Load()
    End Sub

    ''' <summary>
    ''' Writes a fixed comment header, then every character definition, then every item definition,
    ''' each from its GetScript lines, and ends with "[EOF]". DefName entries are not written.
    ''' </summary>
    Public Sub SaveAs(ByVal Path As String)

        Dim fnum As Integer = FreeFile()
        ' OpenMode.Output replaces any existing file at Path.
        FileOpen(fnum, Path, OpenMode.Output, OpenAccess.Write)
        PrintLine(fnum, "//****************************************************************************")
        PrintLine(fnum, "// Script by : Sample Team / Sample User (Sample Shard) ©2001-2004")
        PrintLine(fnum, "// www.sample-team.example")
        PrintLine(fnum, "//****************************************************************************")
        PrintLine(fnum, "//")

        Dim c As CChardef
        For Each c In Chars
            PrintLine(fnum, "")
            PrintLine(fnum, "// **************************************** ")
            Dim st As String
            For Each st In c.GetScript
                PrintLine(fnum, st)
            Next
        Next

        Dim i As CItemDef
        For Each i In Items
            PrintLine(fnum, "")
            PrintLine(fnum, "// **************************************** ")
            Dim st As String
            For Each st In i.GetScript
                PrintLine(fnum, st)
            Next
        Next

        PrintLine(fnum, "")
        PrintLine(fnum, "[EOF]")
        FileClose(fnum)
    End Sub
End Class
