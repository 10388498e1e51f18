' Holds the scripted definition of an object: its event blocks in Events, its name/value tags in
' Tags, its defnames, base ID and name, and the script file it came from. Tag reads and writes
' match names without regard to case. Color and GetOverridesProperty read or rewrite the text
' lines of "@create" events that start with a property word. r_WriteVal splits one script line
' into key and value, sending "tag." or "tag0" keys to SetTagValue and every other key to the
' SetProperty each subclass must supply.
Partial Public MustInherit Class CObjBase
    Inherits CScriptObj


    Public Events As New ArrayList
    Public Tags As New ArrayList

    Public TEvents As New ArrayList
    Public Defname As String = ""
    Public Defname2 As String = ""
    Public BaseID As String
    Public Name As String = ""
    Public ScriptFile As CScriptFile

    ReadOnly Property TagCount() As Integer
        Get
            Return Tags.Count
        End Get
    End Property
    ReadOnly Property TagAt(ByVal number As Integer) As CTag
        Get
            Return CType(Tags(number), CTag)
        End Get
    End Property

    Function IsEventDefined(ByVal EventName As String) As Boolean
        Dim e As CEvent
        EventName = EventName.ToLower
        For Each e In Events
            If e.Name.ToLower = EventName Then Return True
        Next

        Return False
    End Function

    Function GetEvent(ByVal EventName As String) As CEvent
        Dim e As CEvent
        EventName = EventName.ToLower
        For Each e In Events
            If LCase(e.Name) = EventName Then Return e
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Cache for Color: Nothing means not yet looked up, while an empty string records that no
    ''' color line was found.
    ''' </summary>
    Private xColor As String = Nothing
    Property Color() As String
        Get
            ' The first color line in the first matching @create event wins; once cached, even as
            ' empty, the getter does not rescan Events.
            If xColor Is Nothing Then
                Dim evt As CEvent
                For Each evt In Events
                    If evt.Name.ToLower.Trim = "@create" Then
                        Dim line As String
                        For Each line In evt.Lines
                            ' Only the first five characters of the trimmed line are compared, so
                            ' any line starting with "color" is taken.
                            If Left$(line.ToLower.Trim, 5) = "color" Then
                                xColor = Me.GetValueAfter("color", line)
                                Return xColor
                            End If
                        Next
                    End If
                Next

                xColor = ""
                Return ""
            Else
                Return xColor
            End If
        End Get
        Set(ByVal Value As String)
            ' Each @create event gets the value: its last color line is replaced with "
            ' Color=value", or that line is appended if it has none; with no @create event, a new
            ' one holding only that line is added.
            xColor = Value
            If Me.IsEventDefined("@Create") Then
                Dim e As CEvent
                For Each e In Events
                    If e.Name.ToLower.Trim = "@create" Then
                        Dim defined As Boolean = False
                        Dim definedLine As Integer
                        Dim linecounter As Integer

                        Dim line As String
                        For Each line In e.Lines
                            If Me.IsProperty(line, "color") Then
                                defined = True
                                definedLine = linecounter
                            End If
                            linecounter += 1
                        Next

                        If defined = False Then
                            e.Lines.Add("  Color=" & Value)
                        Else
                            e.Lines(definedLine) = "  Color=" & Value
                        End If
                    End If
                Next

            Else
                Dim evt As New CEvent
                evt.Name = "@Create"
                evt.Lines.Add("  Color=" & Value)
                Events.Add(evt)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The run of letters and digits at the start of the trimmed line is the command word, so "
    ''' Color=0481" yields "color" and matches, while "colorx=1" yields "colorx" and does not.
    ''' </summary>
    Private Function IsProperty(ByVal line As String, ByVal propertyname As String) As Boolean
        line = line.Trim.ToLower
        propertyname = propertyname.ToLower
        Dim linecmd As String = ""

        Dim c As Char
        For Each c In line.ToCharArray
            If Char.IsLetterOrDigit(c) Then
                linecmd &= c
            Else
                Exit For
            End If
        Next

        If linecmd = propertyname Then Return True
        Return False
    End Function

    ReadOnly Property GetOverridesProperty(ByVal propertyname As String) As String
        Get
            Dim e As CEvent
            Dim line As String

            For Each e In Events
                If e.Name.ToLower.Trim = "@create" Then
                    For Each line In e.Lines
                        If Me.IsProperty(line, propertyname) Then
                            Return (GetValueAfter(propertyname, line) & "").Trim
                        End If
                    Next
                End If
            Next
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Updates the first tag matching ignoring case and removes it when the new value is empty; an
    ''' unknown name is added with its original casing, even with an empty value.
    ''' </summary>
    Sub SetTagValue(ByVal TagName As String, ByVal Value As String)
        Dim TName As String = TagName.ToLower
        Dim t As CTag
        Dim x As Integer
        Dim exist As Boolean
        Dim index As Integer

        For Each t In Tags
            If t.Name.ToLower = TName Then
                t.Value = Value
                exist = True
                index = x
                Exit For
            End If
            x += 1
        Next

        If exist = False Then
            Dim newt As New CTag
            newt.Name = TagName
            newt.Value = Value
            Tags.Add(newt)
        Else
            If Value = "" Then Tags.RemoveAt(index)
        End If
    End Sub

    ''' <summary>
    ''' Like Tag, but yields "0" when the tag is missing or blank; the numeric 0 assigned to Value
    ''' becomes the string "0".
    ''' </summary>
    Function Tag0(ByVal TagName As String) As String
        Dim Value As String = 0
        Dim TName As String = TagName.ToLower
        Dim t As CTag
        For Each t In Tags
            If t.Name.ToLower = TName Then Value = t.Value
        Next

        If Value.Trim = "" Then Return 0
        Return Value
    End Function

    ''' <summary>
    ''' With duplicate names the last matching tag's value is returned; a missing tag gives an empty
    ''' string.
    ''' </summary>
    Function Tag(ByVal TagName As String) As String
        Dim Value As String = ""
        Dim TName As String = TagName.ToLower
        Dim t As CTag
        For Each t In Tags
            If t.Name.ToLower = TName Then Value = t.Value
        Next

        Return Value
    End Function

    ''' <summary>
    ''' Letters, digits and dots before the first space or "=" form the key, other characters there
    ''' are dropped, and everything after that separator is the value. "tag.owner=bob" splits on "."
    ''' to set tag "owner" to "bob"; "color=0481" reaches SetProperty as key "color", value "0481",
    ''' with double quotes stripped.
    ''' </summary>
    Sub r_WriteVal(ByVal line As String, ByVal linenumber As Integer)
        Dim b As Boolean = True
        Dim Tline As String = ""
        Dim Val As String = ""

        Dim c As Char
        For Each c In line
            If (Char.IsLetter(c) Or Char.IsNumber(c) Or c = ".") And b Then
                Tline &= c.ToString
            ElseIf (c = " " Or c = "=") And b Then
                b = False
            ElseIf Not b Then
                Val &= c.ToString
            End If
        Next

        If Left$(Tline.ToLower, 4) = "tag." Or Left$(Tline.ToLower, 4) = "tag0" Then
            Dim xS() As String = Tline.Split(".")
            SetTagValue(xS(1), Val)
        Else
            SetProperty(Tline, Val.Replace(Chr(34), ""), linenumber)
        End If
    End Sub

    ''' <summary>
    ''' Appending "" makes these getters return an empty string when the backing field is Nothing,
    ''' as xDescription starts out.
    ''' </summary>
    Property Category() As String
        Get
            Return xCategory & ""
        End Get
        Set(ByVal Value As String)
            xCategory = Value
        End Set
    End Property

    Property Subsection() As String
        Get
            Return xSubsection & ""
        End Get
        Set(ByVal Value As String)
            xSubsection = Value
        End Set
    End Property

    Property Description() As String
        Get
            Return xDescription & ""
        End Get
        Set(ByVal Value As String)
            xDescription = Value
        End Set
    End Property

    Function GetTopDefname() As String
        ' Falls back to BaseID when no defname has been set.
        If Defname = "" Then Return BaseID Else Return Defname
    End Function

    MustOverride Sub SetProperty(ByVal propertyName As String, ByVal propertyValue As String, ByVal line As Integer)
    MustOverride Function GetProperty(ByVal propertyName As String, ByVal Line As Integer) As String

    Protected xCategory As String = ""
    Protected xSubsection As String = ""
    Protected xDescription As String
End Class
