' Loads and saves a text table that maps body ids to a replacement id and color, and models
' character definitions read from a script. CChardef collects key/value pairs through SetProperty,
' resolves its display id by following ID references through other definitions in the world, moves
' @create tag lines into stored tags, writes itself back out as script lines, and draws its first
' animation frame. CClass holds the event and tag lists these methods share. Its event lookups
' lowercase the stored name but compare it against the caller's string as given, so callers pass
' lowercase names such as "@create".
Imports System.Drawing
Public Class CBodyDef

    '0x32`=`0x12 {0x191}`=`Human Male (Dead){0xB9A}
    Public BodyDef As New ArrayList()

    ''' <summary>
    ''' One parsed table row. As a Structure it is boxed by value when added to BodyDef, so reusing
    ''' sB for the next line does not alter rows already stored.
    ''' </summary>
    Public Structure sBodyDef
        Dim BaseID As Short
        Dim NewID As Short
        Dim Color As Short
    End Structure

    ''' <summary>
    ''' Each line has the form "base {new} color". Splitting on "{" separates the base id, and
    ''' splitting the rest on "}" gives the new id and the color, so "400 {401} 33" yields BaseID
    ''' 400, NewID 401 and Color 33. Rows are appended without clearing BodyDef. A malformed or
    ''' out-of-range number throws, but Finally still closes the file and rows read before it stay.
    ''' </summary>
    Public Sub Load(ByVal path As String)
        Dim file As Integer
        Dim ligne As String
        Dim sB As sBodyDef
        Dim tmp() As String
        Dim tmp2 As String

        file = FreeFile()
        FileOpen(file, path, OpenMode.Input)
        Try
        Do While Not EOF(file)

            ligne = LineInput(file).Trim
            If ligne = "" Then Continue Do

            ' IndexOf returns -1 when the text is absent and 0 when the line starts with it, so
            ' only lines that contain "-50000" after their first character are skipped.
            If ligne.IndexOf("-50000") < 1 Then
                sB = New sBodyDef
                tmp = ligne.Split(New Char() {"{"c})
                sB.BaseID = CShort(tmp(0).Trim)
                tmp2 = tmp(1)
                tmp = tmp2.Split(New Char() {"}"c})
                sB.NewID = CShort(tmp(0).Trim)
                sB.Color = CShort(tmp(1).Trim)
                BodyDef.Add(sB)
            End If

        Loop
        Finally
            FileClose(file)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every row in the same "base {new} color" layout that Load parses, so a saved table
    ''' can be loaded again.
    ''' </summary>
    Public Sub SaveAs(ByVal path As String)
        Dim file As Integer
        file = FreeFile()
        FileOpen(file, path, OpenMode.Output)

        Dim sB As sBodyDef
        For Each sB In Me.BodyDef

            PrintLine(file, sB.BaseID & " {" & sB.NewID & "} " & sB.Color)

        Next
        FileClose(file)
    End Sub

End Class
Public Class CChardef
    Inherits CObjBase

    Public Event LogEvent(ByVal message As String)

    ''' <summary>
    ''' Backing field for ID. SetProperty assigns it directly, trimmed but with its case kept.
    ''' </summary>
    Protected xID As String
    Public Icon As String
    Public Resources As String

    Public TSpeechs As New ArrayList

    ''' <summary>
    ''' The color is resolved first. Empty gives 0, a hexadecimal string is converted directly, and
    ''' any other text is looked up as a defname on the server and the result converted. A failed
    ''' lookup or conversion is logged and leaves the color at 0. The method returns the bitmap of
    ''' the first frame for DispID, or Nothing when no frames come back.
    ''' </summary>
    Public Function GetAnimation() As Bitmap
        Dim iColor As Integer = 0
        Dim sColor As String = Me.Color

        Select Case sColor
            Case ""
                iColor = 0

            Case Else

                If Me.IsHexaDecimal(sColor) Then
                    iColor = CInt(Me.HexaToNumeric(sColor))
                Else
                    Try
                        Dim tmpObject As Object = ScriptFile.World.Server.GetDefnameValue(sColor)
                        If tmpObject Is Nothing Then
                            CLog.Log(Me.ScriptFile, 0, "Can't resolve COLOR = " & sColor & " on char = " & Me.BaseID)
                        Else
                            iColor = CInt(Me.HexaToNumeric(CStr(tmpObject)))
                        End If
                    Catch Err As Exception
                        CLog.Log(Me.ScriptFile, 0, Err.Message & " in GetAnimation() in ITEMDEF " & Me.BaseID)
                    End Try
                End If
        End Select

        Dim f As Ultima.Frame() = Ultima.Animations.GetAnimation(Me.DispID, 1, 1, iColor, False)
        If f Is Nothing Then Return Nothing
        If f.Length = 0 Then Return Nothing
        Return f(0).Bitmap
    End Function

    Public Property ID() As String
        Get
            Return Me.xID
        End Get
        Set(ByVal Value As String)
            Me.xID = Value
        End Set
    End Property

    Private xCan As String
    Public Property Can() As String
        Get
            Return Me.xCan
        End Get
        Set(ByVal Value As String)
            Me.xCan = Value
        End Set
    End Property

    Private xFoodType As String
    Public xDesires As String
    Public xAversions As String
    Public xBloodColor As String
    Public xDam As String
    Public xArmor As String
    Public xAnim As String
    Public xSound As String
    Public xResLevel As String
    Public xHiredaywage As String
    Public xResdisphue As String ' C'est quoi ???
    Public xResDispdnid As String

    ''' <summary>
    ''' Keys are trimmed and lowercased, and values are trimmed. baseid, defname and defname2 are
    ''' also lowercased, which GetChar depends on because it lowercases its search term. tspeech and
    ''' tevents append, so repeated keys accumulate, while every other key overwrites. Unknown keys
    ''' are logged with the script line number.
    ''' </summary>
    Public Overloads Overrides Sub SetProperty(ByVal PropertyName As String, ByVal PropertyValue As String, ByVal line As Integer)
        If PropertyValue Is Nothing Then PropertyValue = ""
        PropertyValue = PropertyValue.Trim
        Select Case PropertyName.Trim.ToLower

            Case "baseid"
                Me.BaseID = PropertyValue.ToLower

            Case "defname"
                Me.Defname = PropertyValue.ToLower

            Case "defname2"
                Me.Defname2 = PropertyValue.ToLower

            Case "id"
                Me.xID = PropertyValue.Trim

            Case "name"
                Me.Name = PropertyValue

            Case "icon"
                Me.Icon = PropertyValue

            Case "can"
                Me.xCan = PropertyValue

            Case "resources"
                Me.Resources = PropertyValue

            Case "foodtype"
                Me.xFoodType = PropertyValue

            Case "desires"
                Me.xDesires = PropertyValue

            Case "aversions"
                Me.xAversions = PropertyValue

            Case "bloodcolor"
                Me.xBloodColor = PropertyValue

            Case "sound"
                Me.xSound = PropertyValue

            Case "reslevel"
                Me.xResLevel = PropertyValue

            Case "dam"
                Me.xDam = PropertyValue

            Case "armor"
                Me.xArmor = PropertyValue

            Case "anim"
                Me.xAnim = PropertyValue

            Case "tspeech"
                Me.TSpeechs.Add(PropertyValue)

            Case "moverate"
                Me.xMoveRate = PropertyValue

            Case "tevents"
                Me.TEvents.Add(PropertyValue)

            Case "description"
                Me.xDescription = PropertyValue

            Case "subsection"
                Me.xSubsection = PropertyValue

            Case "category"
                Me.xCategory = PropertyValue


            Case "hiredaywage" ' Valeur de 100 a 600 

                Me.xHiredaywage = PropertyValue

            Case "resdisphue"

                Me.xResdisphue = PropertyValue

            Case "resdisphue"

            ' These keys are accepted without being stored or logged.
            Case "resdispdnhue"

            Case "resdispdnid"

            Case Else
                CLog.Log(Me.ScriptFile, line, "unknown property '" & PropertyName & "'")
        End Select

    End Sub
#Region "Property: DispID"
    Private xDispID As Integer
    Public Property DispID() As Integer
        Get
            Return Me.xDispID
        End Get
        Set(ByVal Value As Integer)
            Me.xDispID = Value
        End Set
    End Property

    ''' <summary>
    ''' Performs a linear scan of the world's characters and returns the first one whose BaseID,
    ''' Defname or Defname2 equals the lowercased name. It returns Nothing when none matches.
    ''' </summary>
    Public Shared Function GetChar(ByVal DefName As String, ByVal cWorld As CWorld) As CChardef
        DefName = DefName.ToLower
        Dim I As CChardef
        For Each I In cWorld.Chars

            Select Case DefName

                Case I.BaseID, I.Defname, I.Defname2

                    Return I
            End Select
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' With no ID, DispID comes from BaseID when BaseID is numeric. A numeric ID is converted
    ''' directly. A symbolic ID is followed for up to five hops, and each hop checks the found
    ''' definition's BaseID, not its ID. For example, ID "b" finds a definition whose BaseID "b" is
    ''' not numeric and whose ID is "0x11". The next lookup of "0x11" finds the definition whose
    ''' BaseID is "0x11", and that value becomes DispID.
    ''' </summary>
    Public Sub InitializeID()

        If Me.ID = "" Then
            ' Uses IsDecimal here, while the symbolic-ID branches below use IsNumeric.
            If Me.IsHexaDecimal(Me.BaseID) OrElse Me.IsDecimal(Me.BaseID) Then
                Me.DispID = CInt(Me.HexaToNumeric(Me.BaseID))
            End If
        Else
            If Me.IsHexaDecimal(Me.ID) Or Microsoft.VisualBasic.IsNumeric(Me.ID) Then
                Me.DispID = CInt(Me.HexaToNumeric(Me.ID))
            Else
                Dim nextTest As String = Me.ID
                Dim iCount As Integer
                Do While iCount < 5
                    Dim objCharDef As CChardef = GetChar(nextTest, Me.ScriptFile.World)

                    If objCharDef Is Nothing Then
                        Console.WriteLine("Erreur, impossible de trouvé le ID de l'item : " & Me.BaseID & " (" & nextTest & " semble ne pas exister) origine -> " & Me.ScriptFile.FullPath.Name)
                        Exit Sub
                    End If
                    If objCharDef.IsHexaDecimal(objCharDef.BaseID) OrElse Microsoft.VisualBasic.IsNumeric(objCharDef.BaseID) Then
                        Me.DispID = CInt(Me.HexaToNumeric(objCharDef.BaseID))
                        Exit Sub
                    End If
                    nextTest = objCharDef.ID
                    iCount += 1
                Loop
                ' Reached only when all five hops ran without an early exit, so this message marks
                ' a chain that is too long, not a missing name.
                If iCount = 5 And Me.DispID = 0 Then
                    Console.WriteLine("Erreur, impossible de trouvé le ID de l'item : " & Me.BaseID & " -> (" & nextTest & ")")
                End If
            End If
        End If

    End Sub
#End Region

    Private xMoveRate As String

    Public Sub Fix()
        Dim e As CEvent = Me.GetEvent("@create")

        Dim counter As Integer
        Dim foundTagIndex As Integer = -1
        If Not e Is Nothing Then
            For Each line As String In e.Lines
                Dim tmp As String = line.ToLower.Trim
                If Microsoft.VisualBasic.Left(tmp, 3) = "tag" Then
                    Dim TagValue As String = GetTagValueInLine(line)
                    Dim TagName As String = Me.GetTagNameInLine(line)
                    Me.SetTagValue(TagName, TagValue)

                    foundTagIndex = counter

                End If
                counter += 1
            Next
            If foundTagIndex >= 0 Then
                ' Walks backward from the last tag line so each RemoveAt shifts only lines already
                ' visited and no earlier index moves before it is checked.
                For I As Integer = foundTagIndex To 0 Step -1
                    If Microsoft.VisualBasic.Left(CStr(e.Lines(I)).ToLower.Trim, 3) = "tag" Then e.Lines.RemoveAt(I)
                Next
            End If

        End If

        For I As Integer = 0 To Me.Events.Count - 1
            Dim Evt As CEvent = CType(Me.Events.Item(I), CEvent)
            For II As Integer = 0 To Evt.Lines.Count - 1
                Evt.Lines(II) = "  " & CStr(Evt.Lines(II)).Trim
            Next II
        Next I

    End Sub
    Public Overloads Overrides Function GetProperty(ByVal PropertyName As String, ByVal Line As Integer) As String
        Return ""
    End Function

    ''' <summary>
    ''' Emits the section header, then only non-empty fields, then tspeech and tevents entries, tags
    ''' with non-empty values as "Tag.name=value", the description fields, and each event as
    ''' "ON=name" followed by its lines, with blank lines between groups.
    ''' </summary>
    Public Function GetScript() As String()
        Dim lignes As New ArrayList
        lignes.Add("[CharDef " & Me.BaseID & "]")
        Dim s As String
        Dim t As CTag
        Dim e As CEvent

        If Me.xID <> "" Then lignes.Add("id=" & Me.xID)
        If Me.Defname <> "" Then lignes.Add("defname=" & Me.Defname)
        If Me.Defname2 <> "" Then lignes.Add("defname2=" & Me.Defname2)
        If Me.Name <> "" Then lignes.Add("name=" & Me.Name)
        If Me.Icon <> "" Then lignes.Add("icon=" & Me.Icon)
        If Me.xCan <> "" Then lignes.Add("can=" & Me.xCan)
        If Me.Resources <> "" Then
            lignes.Add("resources=" & Me.Resources)

        End If
        If Me.xFoodType <> "" Then lignes.Add("foodtype=" & Me.xFoodType)
        If Me.xDesires <> "" Then lignes.Add("desires=" & Me.xDesires)
        If Me.xAversions <> "" Then lignes.Add("aversions=" & Me.xAversions)
        If Me.xBloodColor <> "" Then lignes.Add("bloodcolor=" & Me.xBloodColor)
        If Me.xSound <> "" Then lignes.Add("sound=" & Me.xSound)
        If Me.xResLevel <> "" Then lignes.Add("reslevel=" & Me.xResLevel)
        If Me.xResdisphue <> "" Then lignes.Add("resdisphue=" & Me.xResdisphue)
        If Me.xDam <> "" Then lignes.Add("dam=" & Me.xDam)
        If Me.xArmor <> "" Then lignes.Add("armor=" & Me.xArmor)
        If Me.xAnim <> "" Then lignes.Add("anim=" & Me.xAnim)
        If Me.xHiredaywage <> "" Then lignes.Add("hiredaywage=" & Me.xHiredaywage)
        If Me.xMoveRate <> "" Then lignes.Add("moverate=" & Me.xMoveRate)

        For Each s In TSpeechs
            lignes.Add("tspeech=" & s)
        Next

        For Each s In Me.TEvents
            lignes.Add("tevents=" & s)
        Next

        lignes.Add("")
        For Each t In Me.Tags
            If t.Value <> "" Then lignes.Add("Tag." & t.Name & "=" & t.Value)
        Next

        lignes.Add("")
        If Me.xDescription <> "" Then lignes.Add("description=" & Me.xDescription)
        If Me.xSubsection <> "" Then lignes.Add("subsection=" & Me.xSubsection)
        If Me.xCategory <> "" Then lignes.Add("category=" & Me.xCategory)

        Dim l As String
        For Each e In Me.Events
            lignes.Add("")
            lignes.Add("ON=" & e.Name)
            For Each l In e.Lines
                lignes.Add(l)
            Next

        Next

        Dim temp(-1) As String

        For Each s In lignes
            ' Grows the array by one per line. Starting from length 0, ReDim temp(temp.Length)
            ' sets the upper bound to the old length, so the new last slot receives s.
            ReDim Preserve temp(temp.Length)
            temp(UBound(temp)) = s
        Next

        Return temp
    End Function

    Public Function GetBrain() As String

        Dim e As CEvent
        Dim line As String
        Dim line2 As String
        For Each e In Me.Events
            If e.Name.ToLower.Trim = "@create" Then
                For Each line In e.Lines
                    line2 = line.ToLower.Trim
                    If Microsoft.VisualBasic.Left(line2, 5) = "color" Then
                        Continue For
                    ElseIf Microsoft.VisualBasic.Left(line2, 3) = "npc" Then
                        Return GetValueAfter("npc", line)
                    End If
                Next
            End If
        Next
        Return ""
    End Function


End Class
Public Class CClass
    Public ClassName As String
    Public Properties As New CPropertyArray
    Public Events As New ArrayList
    Protected Tags As New ArrayList

    Public Function IsEventDefined(ByVal EventName As String) As Boolean
        Dim T As CEvent
        For Each T In Me.Events
            If T.Name.ToLower = EventName Then Return True
        Next
        Return False
    End Function
    Public Function GetEvent(ByVal EventName As String) As CEvent
        Dim T As CEvent
        For Each T In Me.Events
            If T.Name.ToLower = EventName Then Return T
        Next
        Return Nothing
    End Function

    Public ReadOnly Property TagCount() As Integer
        Get
            Return Me.Tags.Count
        End Get
    End Property
    ''' <summary>
    ''' Default indexed access to tags by position. DirectCast throws if the stored item is not a
    ''' CTag.
    ''' </summary>
    Default Public ReadOnly Property TagAt(ByVal number As Integer) As CTag
        Get
            Return DirectCast(Me.Tags.Item(number), CTag)
        End Get

    End Property

    ''' <summary>
    ''' Matching ignores case, and the loop does not stop at the first hit, so every tag with that
    ''' name is updated while its original spelling is kept. A new tag keeps the caller's spelling.
    ''' </summary>
    Public Sub SetTagValue(ByVal TagName As String, ByVal Value As String)
        Dim found As Boolean
        Dim tmp As String
        Dim T As CTag
        tmp = TagName.ToLower

        For Each T In Me.Tags
            If T.Name.ToLower = tmp Then
                T.Value = Value
                found = True
            End If
        Next
        If Not found Then
            Dim tagt As New CTag
            tagt.Name = TagName
            tagt.Value = Value
            Me.Tags.Add(tagt)
        End If

    End Sub

    ''' <summary>
    ''' Returns the first matching tag's value, ignoring case, or the string "0" when no tag has
    ''' that name.
    ''' </summary>
    Public Function Tag0(ByVal TagName As String) As String
        Dim t As CTag
        Dim tmp As String = TagName.ToLower
        For Each t In Me.Tags
            If t.Name.ToLower = tmp Then
                Return t.Value
            End If
        Next
        Tag0 = "0"
    End Function

End Class
Public Class CPropertyArray
    Inherits ArrayList

    Public Overloads Function GetProperty(ByVal Name As String) As String
        Return ""
    End Function
End Class
Public Class CProperty

    Public [Type] As T_Type
    Public Name As String
    Public Value As String

    Public Enum T_Type
        [Integer] = 0
        [String] = 1
        [Single] = 2
        Array = 3
        Random = 4
    End Enum

End Class
