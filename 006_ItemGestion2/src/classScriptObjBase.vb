Public Class CEvent
    Protected xName As String

    Public Lines As New ArrayList
    Public Property Name() As String
        Get
            Return xName
        End Get
        Set(ByVal Value As String)
            xName = Value
        End Set
    End Property
End Class

Public Class CDefname
    Inherits CScriptObj
    Private xName As String
    Private xValue As String
    Public Property Name() As String
        Get
            Return xName
        End Get
        Set(ByVal Value As String)
            xName = Value
        End Set
    End Property
    Public Property Value() As String
        Get
            Return xValue
        End Get
        Set(ByVal Value As String)
            xValue = Value
        End Set
    End Property
End Class

Public Class CClass
    Public ClassName As String
    Public Properties As New CPropertyArray
    Public Events As New ArrayList
    Protected Tags As New ArrayList

    Public Function IsEventDefined(ByVal EventName As String) As Boolean
        Dim c As CEvent
        EventName = LCase(EventName)
        For Each c In Events
            If c.Name.ToLower = EventName Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Uses the same case-insensitive scan as IsEventDefined and returns the first matching event,
    ''' or Nothing when none matches or the list is empty.
    ''' </summary>
    Public Function GetEvent(ByVal EventName As String) As CEvent
        Dim c As CEvent
        EventName = LCase(EventName)
        For Each c In Events
            If c.Name.ToLower = EventName Then Return c
        Next
        Return Nothing
    End Function

#Region "Tags"
    Public ReadOnly Property TagCount() As Integer
        Get
            Return Tags.Count
        End Get
    End Property

    ''' <summary>
    ''' As the default property, an instance can be indexed directly by position; number must lie in
    ''' 0 to TagCount - 1.
    ''' </summary>
    Default Public ReadOnly Property TagAt(ByVal number As Integer) As CTag
        Get
            Return CType(Tags(number), CTag)
        End Get
    End Property

    ''' <summary>
    ''' Every tag whose name matches case-insensitively is updated, so duplicates all receive the
    ''' value. A new tag, keeping the caller's casing, is appended only when none matches. The
    ''' return value is always Nothing.
    ''' </summary>
    Public Function SetTagValue(ByVal TagName As String, ByVal Value As String) As String
        Dim b As Boolean = False
        Dim LowerName As String = TagName.ToLower
        For Each t As CTag In Tags
            If t.Name.ToLower = LowerName Then
                t.Value = Value
                b = True
            End If
        Next
        If b = False Then
            Dim t As New CTag
            t.Name = TagName
            t.Value = Value
            Tags.Add(t)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The loop does not stop at a match, so the last matching tag wins. It returns the Integer 0
    ''' when nothing matches or the value is blank, and otherwise the raw string, so callers receive
    ''' an Object of either type.
    ''' </summary>
    Public Function Tag0(ByVal TagName As String) As Object
        Dim v0 As String = ""
        TagName = TagName.ToLower
        For Each t As CTag In Tags
            If t.Name.ToLower = TagName Then v0 = t.Value
        Next
        If v0.Trim = "" Then
            Return 0
        Else
            Return v0
        End If
    End Function
#End Region
End Class

Public Class CPropertyArray
    Inherits ArrayList
    Public Function GetProperty(ByVal Name As String) As String
        Return Nothing
    End Function
End Class

Public Class CProperty
    ''' <summary>
    ''' Kind of data the property holds; Value itself is stored as text whatever the kind.
    ''' </summary>
    Enum T_Type
        [Integer]
        [String]
        [Single]
        Array
        Random
    End Enum
    Public Type As T_Type
    Public Name As String
    Public Value As String
End Class

Public Class CChardef
    Inherits CObjBase
    Protected xID As String
    Public xIcon As String
    Public xCan As String
    Public xResources As String
    Public xFoodType As String
    Public xDesires As String
    Public xAversions As String
    Public xBloodColor As String
    Public xDam As String
    Public xArmor As String
    Public xAnim As String
    Public xSound As String
    Public xResLevel As String
    Public xHiredaywage As String
    Public xResdisphue As String
    ''' <summary>
    ''' One entry per "tspeech" line, kept in input order and written back in that order by
    ''' GetScript; TEvents works the same way for "tevents".
    ''' </summary>
    Public TSpeechs As New ArrayList
    Public TEvents As New ArrayList

    Private xDescription As String
    Private xSubsection As String
    Private xCategory As String
    Private xMoveRate As String

    Public Property ID() As String
        Get
            Return xID
        End Get
        Set(ByVal Value As String)
            xID = Value
        End Set
    End Property
    ''' <summary>
    ''' Value is turned into trimmed text that is never Nothing, and Name is trimmed and matched
    ''' case-insensitively. Scalar keys overwrite earlier values, while "tspeech" and "tevents"
    ''' append, so repeated lines accumulate. Unknown keys are reported to the console with their
    ''' line number and otherwise ignored.
    ''' </summary>
    Public Overrides Function SetProperty(ByVal Name As String, ByVal Value As String, ByVal line As Integer) As Object
        If Value Is Nothing Then Value = ""
        Value = Value.Trim
        Dim LowerName As String = Name.Trim.ToLower
        Select Case LowerName
            Case "baseid" : xBaseID = Value
            Case "defname" : xDefname = Value
            Case "defname2" : xDefname2 = Value
            Case "id" : xID = Value.Trim
            Case "name" : xName = Value
            Case "icon" : xIcon = Value
            Case "can" : xCan = Value
            Case "resources" : xResources = Value
            Case "foodtype" : xFoodType = Value
            Case "desires" : xDesires = Value
            Case "aversions" : xAversions = Value
            Case "bloodcolor" : xBloodColor = Value
            Case "sound" : xSound = Value
            Case "reslevel" : xResLevel = Value
            Case "dam" : xDam = Value
            Case "armor" : xArmor = Value
            Case "anim" : xAnim = Value
            Case "tspeech" : TSpeechs.Add(Value)
            Case "moverate" : xMoveRate = Value
            Case "tevents" : TEvents.Add(Value)
            Case "description" : xDescription = Value
            Case "subsection" : xSubsection = Value
            Case "category" : xCategory = Value
            Case "hiredaywage" : xHiredaywage = Value
            Case "resdisphue" : xResdisphue = Value
            Case Else : sConsole.WriteLine("Erreur, incapable de définir '" & Name & "' à la ligne " & line)
        End Select
        Return Nothing
    End Function
    Public Sub Fix()
        Dim e As CEvent = GetEvent("@Create")
        Dim line As Integer
        Dim remove_lines As New ArrayList
        If e IsNot Nothing Then
            For Each s2 As String In e.Lines
                If Left(s2.ToLower.Trim, 3) = "tag" Then
                    Dim val As String = GetTagValueInLine(s2)
                    Dim tag As String = GetTagNameInLine(s2)
                    SetTagValue(tag, val)
                    ' Only the index is recorded here, because removing items from an ArrayList
                    ' while For Each enumerates it throws.
                    remove_lines.Add(line)
                End If
                line += 1
            Next
            For r As Integer = remove_lines.Count - 1 To 0 Step -1
                e.Lines.RemoveAt(CInt(remove_lines(r)))
            Next
        End If
        ' Every event, including @Create, has each line trimmed and prefixed with two spaces, so "
        ' say hi" becomes "  say hi".
        For t As Integer = 0 To Events.Count - 1
            e = Events(t)
            For i As Integer = 0 To e.Lines.Count - 1
                e.Lines.Item(i) = "  " & CStr(e.Lines(i)).Trim
            Next
        Next
    End Sub
    Public Overrides Function GetProperty(ByVal Name As String) As String
        Return Nothing
    End Function

    ''' <summary>
    ''' Emits the header with the base id, then each non-empty scalar field, every tspeech and
    ''' tevents entry, a blank line, the tags, another blank line, description/subsection/category,
    ''' and finally each event as a blank line, "ON=name" and its lines. VB string comparison treats
    ''' Nothing as equal to "", so unset fields are skipped as well.
    ''' </summary>
    Public Function GetScript() As String()
        Dim s As New ArrayList
        s.Add("[CharDef " & xBaseID & "]")
        If xID <> "" Then s.Add("id=" & xID)
        If xDefname <> "" Then s.Add("defname=" & xDefname)
        If xDefname2 <> "" Then s.Add("defname2=" & xDefname2)
        If xName <> "" Then s.Add("name=" & xName)
        If xIcon <> "" Then s.Add("icon=" & xIcon)
        If xCan <> "" Then s.Add("can=" & xCan)
        If xResources <> "" Then s.Add("resources=" & xResources)
        If xFoodType <> "" Then s.Add("foodtype=" & xFoodType)
        If xDesires <> "" Then s.Add("desires=" & xDesires)
        If xAversions <> "" Then s.Add("aversions=" & xAversions)
        If xBloodColor <> "" Then s.Add("bloodcolor=" & xBloodColor)
        If xSound <> "" Then s.Add("sound=" & xSound)
        If xResLevel <> "" Then s.Add("reslevel=" & xResLevel)
        If xResdisphue <> "" Then s.Add("resdisphue=" & xResdisphue)
        If xDam <> "" Then s.Add("dam=" & xDam)
        If xArmor <> "" Then s.Add("armor=" & xArmor)
        If xAnim <> "" Then s.Add("anim=" & xAnim)
        If xHiredaywage <> "" Then s.Add("hiredaywage=" & xHiredaywage)
        If xMoveRate <> "" Then s.Add("moverate=" & xMoveRate)
        Dim ts, te As String
        For Each ts In TSpeechs
            s.Add("tspeech=" & ts)
        Next
        For Each te In TEvents
            s.Add("tevents=" & te)
        Next
        s.Add("")
        Dim t As CTag
        For Each t In Tags
            ' Tags with an empty value are left out, so a tag set to "" does not appear in the
            ' script.
            If t.Value <> "" Then s.Add("Tag." & t.Name & "=" & t.Value)
        Next
        s.Add("")
        If xDescription <> "" Then s.Add("description=" & xDescription)
        If xSubsection <> "" Then s.Add("subsection=" & xSubsection)
        If xCategory <> "" Then s.Add("category=" & xCategory)
        Dim e As CEvent
        Dim line As String
        For Each e In Events
            s.Add("")
            s.Add("ON=" & e.Name)
            For Each line In e.Lines
                s.Add(line)
            Next
        Next
        ' Starting from an empty array gives UBound -1, so the first ReDim Preserve makes room at
        ' index 0 and each line then extends the array by one element.
        Dim FileS As String() = {}
        Dim lg As String
        For Each lg In s
            ReDim Preserve FileS(UBound(FileS) + 1)
            FileS(UBound(FileS)) = lg
        Next
        Return FileS
    End Function
End Class

Public Class CArtWork

    ''' <summary>
    ''' FileGet reads the three 32-bit fields in declaration order, 12 bytes per record; a LookUp of
    ''' -1 marks an empty slot.
    ''' </summary>
    Structure TIndex
        Public LookUp As Integer
        Public Length As Integer
        Public Extra As Integer
    End Structure
    ''' <summary>
    ''' A bound of &amp;H3FFF gives 16384 slots, indexed 0 to 16383.
    ''' </summary>
    Public idxArtWork(&H3FFF) As TIndex

    Public Sub New()
        Dim fN As Integer = FreeFile()
        FileOpen(fN, CServer.PathUO & "\ArtIdx.mul", OpenMode.Binary, OpenAccess.Default, OpenShare.Default)

        ' Seek positions are 1-based, so this starts at byte offset 196608 (3 * 65536). At 12
        ' bytes per record, reading begins at record 16384 of the file.
        Seek(fN, (CLng(3) * 65536) + 1)
        Dim n As Integer = 0
        Dim t As TIndex
        ' Reads exactly 16384 consecutive records and stores each one in slot n, whatever its
        ' LookUp value.
        Do
            FileGet(fN, t)
            If t.LookUp <> -1 Then
                idxArtWork(n) = t
            Else
                t.LookUp = -1
                idxArtWork(n) = t
            End If
            n += 1
        Loop While n <= &H3FFF

        FileClose(fN)
    End Sub
    ''' <summary>
    ''' Returns, in ascending order, the boxed Integer indices of slots whose LookUp is -1.
    ''' </summary>
    Public Function GetFreeArt() As ArrayList
        Dim a As New ArrayList
        For i As Integer = 0 To &H3FFF
            If idxArtWork(i).LookUp = -1 Then
                a.Add(i)
            End If
        Next
        Return a
    End Function
    ''' <summary>
    ''' Complement of GetFreeArt: together the two lists cover all 16384 slots with no overlap.
    ''' </summary>
    Public Function GetHandledArt() As ArrayList
        Dim a As New ArrayList
        For i As Integer = 0 To &H3FFF
            If idxArtWork(i).LookUp <> -1 Then
                a.Add(i)
            End If
        Next
        Return a
    End Function
End Class
