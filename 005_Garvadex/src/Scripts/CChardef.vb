' Holds one character definition from a script: raw string keys, a numeric display ID, and lists
' of speech entries, event names and event blocks. InitializeID resolves DispID, either from a
' numeric BaseID or ID or by following ID references through GetChar across the world's character
' list. GetAnimation then combines DispID with a resolved hue to render one frame. Fix moves "tag"
' lines out of @Create into tags and reindents event lines, and GetScript writes the definition
' back out as [CharDef] lines. Option Compare Text makes every string comparison here
' case-insensitive.
Option Compare Text

Imports Ultima

Namespace Scripts
<Serializable()> Public Class CChardef
    Inherits CObjBase

#Region "Event"
    Public Event LogEvent(ByVal message As String)
#End Region

#Region "Function"

    ''' <summary>
    ''' Returns the first frame's bitmap for DispID, drawn with the resolved hue, or Nothing when
    ''' the lookup throws or yields no frames.
    ''' </summary>
    Public Function GetAnimation(World As CWorld) As System.Drawing.Bitmap
        'Get the display ID
        'get the Display Color ID
        Dim Hue As Integer
        Dim bodyAnim() As Frame = Nothing

        Hue = 0
        ' An empty Color gives hue 0 and a hex string is converted directly. Any other value is
        ' treated as a defname and looked up through the server, so an unresolved name leaves the
        ' hue at 0.
        Select Case Me.Color
            Case ""
                Hue = 0
            Case Else
                If IsHexaDecimal(Me.Color) = True Then
                    Hue = HexaToNumeric(Me.Color)

                Else
                    'Peut etre une definition?
                    Try
                        Dim ColorObject As Object = World.Server.GetDefnameValue(Me.Color)

                        ' An empty lookup result is logged and leaves the hue at 0; a found value
                        ' is then parsed like a hex colour.
                        If ColorObject = "" Then
                            CLog.Log(ScriptFile, 0, "Can't resolve COLOR = " & Me.Color & " on char = " & Me.BaseID)

                        Else
                            Hue = HexaToNumeric(CStr(ColorObject))

                        End If


                    Catch ex As Exception
                        ' A failed lookup is only logged, and the frame is still rendered with hue
                        ' 0.
                        CLog.Log(ScriptFile, 0, ex.Message & " in GetAnimation() in ITEMDEF " & BaseID)
                    End Try
                End If
        End Select

        ' If the lookup throws, bodyAnim stays Nothing, so the guards below return Nothing instead
        ' of propagating the error.
        Try
            bodyAnim = Ultima.Animations.GetAnimation(DispID, 1, 1, Hue, False)

        Catch ex As Exception
            CLog.Log(ScriptFile, 0, ex.Message & " in GetAnimation() in ITEMDEF " & BaseID)
        End Try

        If bodyAnim Is Nothing Then Return Nothing
        If bodyAnim.Length = 0 Then Return Nothing
        Return bodyAnim(0).Bitmap
    End Function

#End Region

#Region "Properties"

    ''' <summary>
    ''' These string properties keep script values unparsed and default to "", which GetScript
    ''' treats as "key absent" and omits.
    ''' </summary>
    Private xIcon As String = ""
    Public Property Icon() As String
        Get
            Return xIcon
        End Get
        Set(ByVal Value As String)
            xIcon = Value
        End Set
    End Property

    Private xCan As String = ""
    Public Property Can() As String
        Get
            Return xCan
        End Get
        Set(ByVal Value As String)
            xCan = Value
        End Set
    End Property

    Private xResources As String = ""
    Public Property Resources() As String
        Get
            Return xResources
        End Get
        Set(ByVal Value As String)
            xResources = Value
        End Set
    End Property

    Private xFoodType As String = ""
    Public Property FoodType() As String
        Get
            Return xFoodType
        End Get
        Set(ByVal Value As String)
            xFoodType = Value
        End Set
    End Property


    Private xDesires As String = ""
    Public Property Desires() As String
        Get
            Return xDesires
        End Get
        Set(ByVal Value As String)
            xDesires = Value
        End Set
    End Property

    Private xAversions As String = ""
    Public Property Aversions() As String
        Get
            Return xAversions
        End Get
        Set(ByVal Value As String)
            xAversions = Value
        End Set
    End Property

    Private xBloodColor As String = ""
    Public Property BloodColor() As String
        Get
            Return xBloodColor
        End Get
        Set(ByVal Value As String)
            xBloodColor = Value
        End Set
    End Property

    Private xDam As String = ""
    Public Property Dam() As String
        Get
            Return xDam
        End Get
        Set(ByVal Value As String)
            xDam = Value
        End Set
    End Property

    Private xArmor As String = ""
    Public Property Armor() As String
        Get
            Return xArmor
        End Get
        Set(ByVal Value As String)
            xArmor = Value
        End Set
    End Property

    Private xAnim As String = ""
    Public Property Anim() As String
        Get
            Return xAnim
        End Get
        Set(ByVal Value As String)
            xAnim = Value
        End Set
    End Property

    Private xSound As String = ""
    Public Property Sound() As String
        Get
            Return xSound
        End Get
        Set(ByVal Value As String)
            xSound = Value
        End Set
    End Property

    Private xResLevel As String = ""
    Public Property ResLevel() As String
        Get
            Return xResLevel
        End Get
        Set(ByVal Value As String)
            xResLevel = Value
        End Set
    End Property

    Private xHiredaywage As String = ""
    Public Property Hiredaywage() As String
        Get
            Return xHiredaywage
        End Get
        Set(ByVal Value As String)
            xHiredaywage = Value
        End Set
    End Property

    Private xResdisphue As String = ""
    Public Property Resdisphue() As String
        Get
            Return xResdisphue
        End Get
        Set(ByVal Value As String)
            xResdisphue = Value
        End Set
    End Property

    Private xresdispdnhue As String = ""
    Public Property resdispdnhue() As String
        Get
            Return xresdispdnhue
        End Get
        Set(ByVal Value As String)
            xresdispdnhue = Value
        End Set
    End Property

    Private xResDispdnid As String = ""
    Public Property ResDispdnid() As String
        Get
            Return xResDispdnid
        End Get
        Set(ByVal Value As String)
            xResDispdnid = Value
        End Set
    End Property

    ''' <summary>
    ''' Character Can Talk in the World?
    ''' </summary>
    Public TSpeechs As New List(Of String)

    Private xMoveRate As String = ""
    Public Property MoveRate() As String
        Get
            Return xMoveRate
        End Get
        Set(ByVal Value As String)
            xMoveRate = Value
        End Set
    End Property

    ''' <summary>
    ''' Stays 0 until InitializeID finds a numeric ID; the five-hop check in InitializeID relies on
    ''' 0 meaning unresolved.
    ''' </summary>
    Private xDispID As Integer
    Public Property DispID() As Integer
        Get
            Return xDispID
        End Get
        Set(ByVal Value As Integer)
            xDispID = Value
        End Set
    End Property

#End Region


#Region "Shared Function"

    ''' <summary>
    ''' Scans the world's character list in order and returns the first definition whose BaseID,
    ''' Defname or Defname2 equals DefName, matched case-insensitively. With duplicates, the
    ''' earliest entry wins; with no match, it returns Nothing.
    ''' </summary>
    Public Shared Function GetChar(ByVal DefName As String, ByVal cWorld As CWorld) As CChardef
        Dim ItemDef As CChardef
        For Each ItemDef In cWorld.Chars
            Select Case DefName
                Case ItemDef.BaseID, ItemDef.Defname, ItemDef.Defname2
                    Return ItemDef

            End Select
        Next
        Return Nothing
    End Function
#End Region

#Region "Sub"
    Sub InitializeID(ByVal World As CWorld)
        Dim [Continue] As Integer
        Dim ComputeID As String

        ' Without an ID, the BaseID itself is used when it is numeric. A non-numeric BaseID leaves
        ' DispID unchanged.
        If ID = "" Then
            'Pas de ID!!!, defname=BaseID
            If IsHexaDecimal(BaseID) = True OrElse IsDecimal(BaseID) = True Then
                Me.DispID = HexaToNumeric(BaseID)

            End If
        Else

            'Specifie un ID
            If IsHexaDecimal(Me.ID) = True Or IsNumeric(Me.ID) = True Then
                'Numœrique
                Me.DispID = HexaToNumeric(ID)

            Else
                'Tentative de parent BASED:
                ComputeID = ID
                ' Follows the ID chain for at most five hops, starting from zero. For example, if
                ' ID names a definition whose BaseID is non-numeric but whose own ID names another
                ' definition with a hex BaseID, the second hop sets DispID. Parents are judged by
                ' their script BaseID, not their DispID, so definitions need not be initialized in
                ' any particular order.
                Do While [Continue] < 5
                    Dim ItemDef As CChardef = CChardef.GetChar(ComputeID, World)
                    ' A reference that names no definition ends resolution, and DispID keeps its
                    ' previous value.
                    If ItemDef Is Nothing Then
                        System.Console.WriteLine("Erreur, impossible de trouvé le ID de l'item : " & Me.BaseID & " (" & ComputeID & " semble ne pas exister) origine -> " & Me.ScriptFile.FullPath.Name)
                        Exit Sub

                    Else
                        'ID Trouvé?
                        If IsHexaDecimal(ItemDef.BaseID) = True OrElse IsNumeric(ItemDef.BaseID) = True Then
                            Me.DispID = HexaToNumeric(ItemDef.BaseID)
                            Exit Sub 'OK!, trouvé.
                        End If

                        'Une autre Based ID.
                        If ItemDef.ID = "" Then
                            ' The chain stops at a definition with neither a numeric BaseID nor an
                            ' ID to follow, so nothing can be resolved.
                            System.Console.WriteLine("Erreur, impossible de trouvé le ID de l'item : " & Me.BaseID & " -> (" & ComputeID & ")")
                            Exit Sub
                        End If
                        ComputeID = ItemDef.ID
                    End If
                    [Continue] += 1
                Loop

                ' This point is reached only after five hops without success, so the message
                ' reports the last reference tried.
                If [Continue] = 5 And Me.DispID = 0 Then
                    System.Console.WriteLine("Erreur, impossible de trouvé le ID de l'item : " & Me.BaseID & " -> (" & ComputeID & ")")

                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Repair Listof script tag
    ''' </summary>
    Sub Fix()
        ' Used only as a flag that at least one tag line was seen; its index value is never read.
        Dim LineTagIndex As Integer = -1
        Dim LineTag As String
        ' Only the @Create event is scanned for tag lines; all other events keep their lines.
        Dim Evt As CEvent = GetEvent("@Create")
        If Not Evt Is Nothing Then

            Dim I As Integer
            ' Each line starting with "tag" is copied into Tags. Removal waits until after the
            ' loop, because changing Lines inside For Each would break the enumeration. Every
            ' matching line is then removed, from the end backward.
            For Each LineTag In Evt.Lines
                ' Any line whose trimmed text begins with these three letters counts, in any case.
                If Left(LineTag.ToLower.Trim, 3) = "tag" Then
                    Dim TagValue As String = GetTagValueInLine(LineTag)
                    Dim TagName As String = GetTagNameInLine(LineTag)
                    Me.SetTagValue(TagName, TagValue)
                    LineTagIndex = I
                End If
                I += 1
            Next

            'Remove lines of tag
            If LineTagIndex >= 0 Then
                ' Walking backward means each RemoveAt only shifts lines that have already been
                ' checked.
                For J As Integer = Evt.Lines.Count - 1 To 0 Step -1
                    If Left(CStr(Evt.Lines(J)).ToLower.Trim, 3) = "tag" Then Evt.Lines.RemoveAt(J)
                Next
            End If
        End If


        'Add prefix for create
        For EvtIndex As Integer = 0 To Events.Count - 1
            Evt = Events(EvtIndex)
            For A As Integer = 0 To Evt.Lines.Count - 1
                ' Every line of every event is trimmed and given a two-space indent, so running
                ' Fix again produces the same text.
                Evt.Lines(A) = "  " & Evt.Lines(A).Trim
            Next
        Next
    End Sub

#End Region

#Region "Function"
    Public Overrides Function GetProperty(PropertyName As String, Line As Integer) As String
        ' Returns "" for every property name and line.
        Return ""

    End Function
#End Region

    ''' <summary>
    ''' Emits lines in a fixed order: the header; identity keys; the remaining keys in the order
    ''' listed; each tspeech and tevents entry; non-empty tags; description, subsection and
    ''' category; and then each event with an ON= header and its lines verbatim. Blank lines
    ''' separate these sections.
    ''' </summary>
    Public Function GetScript() As String()
        Dim Output As New ArrayList
        Output.Add("[CharDef " & Me.BaseID & "]")
        Dim LineEvent, LineTspeech As String

        ' Reads the inherited ID field directly. Like every key here, it is written only when it
        ' is non-empty.
        If xID <> "" Then Output.Add("id=" & Me.xID)
        If Me.Defname <> "" Then Output.Add("defname=" & Me.Defname)
        If Me.Defname2 <> "" Then Output.Add("defname2=" & Me.Defname2)
        If Me.Name <> "" Then Output.Add("name=" & Me.Name)

        If Me.Icon <> "" Then Output.Add("icon=" & Me.Icon)
        If Me.xCan <> "" Then Output.Add("can=" & Me.xCan)
        If Me.Resources <> "" Then Output.Add("resources=" & Me.Resources)
        If Me.xFoodType <> "" Then Output.Add("foodtype=" & Me.xFoodType)
        If Me.xDesires <> "" Then Output.Add("desires=" & Me.xDesires)
        If Me.xAversions <> "" Then Output.Add("aversions=" & Me.xAversions)
        If Me.xBloodColor <> "" Then Output.Add("bloodcolor=" & Me.xBloodColor)
        If Me.xSound <> "" Then Output.Add("sound=" & Me.xSound)
        If Me.xResLevel <> "" Then Output.Add("reslevel=" & Me.xResLevel)
        If Me.xResdisphue <> "" Then Output.Add("resdisphue=" & Me.xResdisphue)
        If Me.xresdispdnhue <> "" Then Output.Add("resdispdnhue=" & Me.xresdispdnhue)
        If Me.xResDispdnid <> "" Then Output.Add("resdispdnid=" & Me.xResDispdnid)

        If Me.xDam <> "" Then Output.Add("dam=" & Me.xDam)
        If Me.xArmor <> "" Then Output.Add("armor=" & Me.xArmor)
        If Me.xAnim <> "" Then Output.Add("anim=" & Me.xAnim)
        If Me.xHiredaywage <> "" Then Output.Add("hiredaywage=" & Me.xHiredaywage)
        If Me.xMoveRate <> "" Then Output.Add("moverate=" & Me.xMoveRate)

        For Each LineTspeech In Me.TSpeechs
            Output.Add("tspeech=" & LineTspeech)
        Next

        For Each LineEvent In Me.TEvents
            Output.Add("tevents=" & LineEvent)
        Next

        Output.Add("")
        Dim Tag As CTag
        For Each Tag In Me.Tags
            ' Tags with an empty value are dropped, so writing the script and reading it back
            ' loses them.
            If Tag.Value <> "" Then Output.Add("Tag." & Tag.Name & "=" & Tag.Value)
        Next

        Output.Add("")
        If xDescription <> "" Then Output.Add("description=" & xDescription)
        If xSubsection <> "" Then Output.Add("subsection=" & xSubsection)
        If xCategory <> "" Then Output.Add("category=" & xCategory)

        Dim Evt As CEvent
        Dim Line As String
        For Each Evt In Events
            Output.Add("")
            Output.Add("ON=" & Evt.Name)
            For Each Line In Evt.Lines
                Output.Add(Line)
            Next
        Next

        ' Starts as a zero-length array and grows by one per line, keeping the order of Output.
        Dim Array(-1) As String
        Dim Lines As String

        For Each Lines In Output
            ReDim Preserve Array(UBound(Array) + 1)
            Array(UBound(Array)) = Lines
        Next

        Return Array
    End Function

    ''' <summary>
    ''' Search the charDef Color
    ''' </summary>
    Public Function GetBrain() As String
        ' Searches @create events in Events order. Within an event, the first line whose trimmed
        ' text starts with "color" or "npc" supplies the value after that key, and "color" is
        ' tested first on each line. It returns "" when no line matches.
        For Each Evt As CEvent In Events
            If Evt.Name.ToLower.Trim = "@create" Then
                Dim Line As String
                For Each LineI As String In Evt.Lines
                    Line = LineI.ToLower.Trim
                    If Left(Line, "color".Length) = "color" Then Return GetValueAfter("color", LineI)
                    If Left(Line, "npc".Length) = "npc" Then Return GetValueAfter("npc", LineI)


                Next

            End If
        Next
        Return ""
    End Function

End Class
End Namespace
