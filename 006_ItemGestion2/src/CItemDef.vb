' Describes one item definition read from a script file: it stores the item's attributes as text,
' turns them into a numeric art id and a tinted picture, and writes them back out as script lines.
' SetProperty fills the fields by key while a file is read, and GetProperty reads them back by the
' same keys. InitItemsDispID must run over all loaded script files before GetImage, because DispID
' stays 0 until then and GetImage refuses an id of 0. The colour is not a field; it lives as a
' "Color=" line inside the @Create event, which Color, GetImage, Clone and GetScript all share.
' GetScript writes each non-empty field, the tags and the events in a fixed order.
Imports System.Drawing

Partial Public Class CItemDef
    Inherits CObjBase

    ''' <summary>
    ''' Most attributes are kept as the raw script text, so unset ones are Nothing until something
    ''' assigns them; some public getters turn Nothing into "" while GetProperty returns the field
    ''' as it is.
    ''' </summary>
    Protected xID As String
    Protected xResources As String
    Protected xType As String
    Protected xRange As String
    Protected xReplicate As String
    Protected xReqStr As String
    Protected xTSpeech As String
    Protected xFlip As String
    ''' <summary>
    ''' Numeric art id worked out by InitItemsDispID; it is 0 until then, and 0 makes GetImage give
    ''' up.
    ''' </summary>
    Private xDispID As Integer
    ''' <summary>
    ''' Together with xMinDam this holds the parsed Dam text; both start at 0, so Dam reads "0"
    ''' until a value is set.
    ''' </summary>
    Protected xMaxDam As Integer
    Protected xMinDam As Integer
    Protected xValeur As String
    Protected xArmor As String
    Protected xSpeed As String
    ''' <summary>
    ''' Holds whatever text was assigned; after SetProperty this is "True", "False" or Nothing, and
    ''' the TwoHands getter maps it to "y"/"n".
    ''' </summary>
    Protected xTwohands As String
    Protected xWeight As String
    Protected xSkill As String
    Protected xSkillmake As String
    Protected xResources2 As String
    Protected xDupelist As String
    Protected xDupeItem As String
    Protected xTdata1 As String
    Protected xTdata2 As String
    Protected xTdata3 As String
    Protected xPile As String
    Protected xTdata4 As String
    Protected xMultiRegion As String
    Protected xCategory As String
    Protected xSubsection As String
    Protected xDescription As String
    Protected xDye As String
    Protected xLayer As String

    Public Property ID() As String
        Get
            Return xID
        End Get
        Set(ByVal Value As String)
            xID = Value
        End Set
    End Property
    Public Property Resources() As String
        Get
            Return xResources
        End Get
        Set(ByVal Value As String)
            xResources = Value
        End Set
    End Property
    Public Property Type() As String
        Get
            Return xType
        End Get
        Set(ByVal Value As String)
            xType = Value
        End Set
    End Property
    Public Property Range() As String
        Get
            Return xRange
        End Get
        Set(ByVal Value As String)
            xRange = Value
        End Set
    End Property
    Public Property Replicate() As String
        Get
            Return xReplicate
        End Get
        Set(ByVal Value As String)
            xReplicate = Value
        End Set
    End Property
    Public Property ReqStr() As String
        Get
            Return xReqStr
        End Get
        Set(ByVal Value As String)
            xReqStr = Value
        End Set
    End Property
    ''' <summary>
    ''' Like Flip, Valeur, Armor, Speed, Weight and Skill, this getter returns "" instead of Nothing
    ''' for an unset field, so callers can compare without a null check.
    ''' </summary>
    Public Property TSpeech() As String
        Get
            If Not xTSpeech Is Nothing Then Return xTSpeech
            Return ""
        End Get
        Set(ByVal Value As String)
            xTSpeech = Value
        End Set
    End Property
    Public Property Flip() As String
        Get
            If Not xFlip Is Nothing Then Return xFlip
            Return ""
        End Get
        Set(ByVal Value As String)
            xFlip = Value
        End Set
    End Property
    ''' <summary>
    ''' Set by InitItemsDispID from ID or BaseID; Clone copies it directly.
    ''' </summary>
    Public Property DispID() As Integer
        Get
            Return xDispID
        End Get
        Set(ByVal Value As Integer)
            xDispID = Value
        End Set
    End Property
    Public Function GetImage(ByVal serv As CServer) As Bitmap
        Dim MyID As Integer = xDispID
        ' Color reads the first "color" line of the @Create event and is Nothing when there is
        ' none, which leaves Hue at 0.
        Dim strHue As String = Color


        If xDispID = 0 Then
            sConsole.DEBUG_ERR("ERREUR de traitement d'image de l'item = " & DefName & " (" & Name & ") [DISPID = 0]")
            Return Nothing
        End If
        ' The art is fetched before the hue is resolved, and the null check comes after, so a
        ' missing image is only reported once the hue work is done.
        Dim objBitmap As Bitmap = Ultima.Art.GetStatic(MyID)

        Dim Hue As Integer
        If Not strHue Is Nothing Then
            ' "0" and "" fall through this empty branch, keeping Hue at 0 so no tint is applied.
            If strHue = "0" Or strHue = "" Then
            ElseIf IsNumeric(strHue) Or IsHexaDecimal(strHue) Then
                Hue = HexaToNumeric(strHue)
            Else

                ' Any other text is treated as a defname and looked up on the server, e.g. a
                ' colour name defined in the scripts; if it cannot be resolved it is logged and
                ' Hue stays 0.
                Dim hueName As String = strHue
                strHue = serv.GetDefnameValue(hueName)

                If Not strHue Is Nothing Then
                    Hue = HexaToNumeric(strHue)
                Else
                    sConsole.DEBUG_ERR("ERREUR de DEFNAME -> Incapable de résoudre '" & hueName & "'")
                End If
            End If
        End If

        If objBitmap Is Nothing Then
            sConsole.DEBUG_ERR("ERREUR de traitement d'image du ID = " & NumericToHexa(MyID) & " (" & MyID & ") [" & Name & "]")
            Return Nothing
        Else
            If Hue > 0 Then
                sConsole.WriteLine("Coloration de " & BaseID & " " & NumericToHexa(Hue))
                ' The hue value is one-based while GetHue takes a zero-based index, hence Hue - 1;
                ' a Hue of 1 uses table entry 0.
                Ultima.Hues.GetHue(Hue - 1).ApplyTo(objBitmap, False)
            End If

            Return objBitmap
        End If
    End Function
    ''' <summary>
    ''' Returns a single number when the range collapses, otherwise "min,max". With min 3 and max 7
    ''' it gives "3,7"; with 5 and 5 it gives "5"; with min 9 and max 4 it gives only "4".
    ''' </summary>
    Public Property Dam() As String
        Get
            If xMaxDam = xMinDam Or xMinDam > xMaxDam Then
                Return xMaxDam
            End If
            Return xMinDam & "," & xMaxDam
        End Get
        Set(ByVal Value As String)
            ' InStr returns the comma position, and any non-zero value counts as True. Only the
            ' first two comma parts are read, so "1,2,3" sets 1 and 2. Text that CInt cannot
            ' convert throws instead of being skipped.
            If InStr(Value, ",") Then
                Dim Arr() As String = Split(Value, ",")
                xMinDam = CInt(Arr(0))
                xMaxDam = CInt(Arr(1))
            Else
                xMinDam = CInt(Value)
                xMaxDam = CInt(Value)
            End If
        End Set
    End Property
    Public Property Valeur() As String
        Get
            If Not xValeur Is Nothing Then Return xValeur
            Return ""
        End Get
        Set(ByVal Value As String)
            xValeur = Value
        End Set
    End Property
    Public Property Armor() As String
        Get
            If Not xArmor Is Nothing Then Return xArmor
            Return ""
        End Get
        Set(ByVal Value As String)
            xArmor = Value
        End Set
    End Property
    Public Property Speed() As String
        Get
            If Not xSpeed Is Nothing Then Return xSpeed
            Return ""
        End Get
        Set(ByVal Value As String)
            xSpeed = Value
        End Set
    End Property
    ''' <summary>
    ''' Maps the stored text without regard to case: "true", "y" and "1" give "y"; "false", "n" and
    ''' "0" give "n"; anything else, or Nothing, gives "".
    ''' </summary>
    Public Property TwoHands() As String
        Get
            If xTwohands Is Nothing Then Return ""
            Select Case xTwohands.ToLower
                Case "true", "y" : Return "y"
                Case "false", "n" : Return "n"
                Case "1" : Return "y"
                Case "0" : Return "n"
            End Select
            Return ""
        End Get
        Set(ByVal Value As String)
            xTwohands = Value
        End Set
    End Property
    Public Property Weight() As String
        Get
            If Not xWeight Is Nothing Then Return xWeight
            Return ""
        End Get
        Set(ByVal Value As String)
            xWeight = Value
        End Set
    End Property
    Public Property Skill() As String
        Get
            If Not xSkill Is Nothing Then Return xSkill
            Return ""
        End Get
        Set(ByVal Value As String)
            xSkill = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the getters above, this one and Resources2 fall off the end when the field is
    ''' Nothing, so they return Nothing rather than "".
    ''' </summary>
    Public Property Skillmake() As String
        Get
            If Not xSkillmake Is Nothing Then Return xSkillmake
        End Get
        Set(ByVal Value As String)
            xSkillmake = Value
        End Set
    End Property
    Public Property Resources2() As String
        Get
            If Not xResources2 Is Nothing Then Return xResources2
        End Get
        Set(ByVal Value As String)
            xResources2 = Value
        End Set
    End Property
    Public Property Dupelist() As String
        Get
            Return xDupelist
        End Get
        Set(ByVal Value As String)
            xDupelist = Value
        End Set
    End Property
    Public Property DupeItem() As String
        Get
            Return xDupeItem
        End Get
        Set(ByVal Value As String)
            xDupeItem = Value
        End Set
    End Property
    Public Property Tdata1() As String
        Get
            Return xTdata1
        End Get
        Set(ByVal Value As String)
            xTdata1 = Value
        End Set
    End Property
    Public Property Tdata2() As String
        Get
            Return xTdata2
        End Get
        Set(ByVal Value As String)
            xTdata2 = Value
        End Set
    End Property
    Public Property Tdata3() As String
        Get
            Return xTdata3
        End Get
        Set(ByVal Value As String)
            xTdata3 = Value
        End Set
    End Property
    Public Property Pile() As String
        Get
            Return xPile
        End Get
        Set(ByVal Value As String)
            xPile = Value
        End Set
    End Property
    Public Property Tdata4() As String
        Get
            Return xTdata4
        End Get
        Set(ByVal Value As String)
            xTdata4 = Value
        End Set
    End Property
    Public Property MultiRegion() As String
        Get
            Return xMultiRegion
        End Get
        Set(ByVal Value As String)
            xMultiRegion = Value
        End Set
    End Property
    Public Property Category() As String
        Get
            Return xCategory
        End Get
        Set(ByVal Value As String)
            xCategory = Value
        End Set
    End Property
    Public Property Subsection() As String
        Get
            Return xSubsection
        End Get
        Set(ByVal Value As String)
            xSubsection = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            Return xDescription
        End Get
        Set(ByVal Value As String)
            xDescription = Value
        End Set
    End Property
    Public Property Dye() As String
        Get
            Return xDye
        End Get
        Set(ByVal Value As String)
            xDye = Value
        End Set
    End Property

    Public Property Layer() As String
        Get
            Return xLayer
        End Get
        Set(ByVal Value As String)
            xLayer = Value
        End Set
    End Property

    ''' <summary>
    ''' Looks a field up by its script key, ignoring case and surrounding spaces. Most keys return
    ''' the raw field, so unset ones come back as Nothing; only baseid, id and weight turn Nothing
    ''' into "". "component" reads the same field as "multiregion".
    ''' </summary>
    Public Overrides Function GetProperty(ByVal Name As String) As String
        Dim Output As String

        Select Case Name.Trim.ToLower
            Case "baseid"
                If Not xBaseID Is Nothing Then Return xBaseID Else Return ""
            Case "defname"
                Return xDefname
            Case "defname2"
                Return xDefname2
            Case "id"
                If Not xID Is Nothing Then Return xID Else Return ""
            Case "name"
                Return xName
            Case "tspeech"
                Return xTSpeech
            Case "tdata1"
                Return xTdata1
            Case "tdata2"
                Return xTdata2
            Case "tdata3"
                Return xTdata3
            Case "tdata4"
                Return xTdata4
            Case "component"
                Return xMultiRegion
            Case "multiregion"
                Return xMultiRegion
            Case "weight"
                ' The Weight getter is only used for the emptiness test; the result equals
                ' xWeight, or "" when that is Nothing.
                If Weight <> "" Then Return xWeight Else Return ""
            Case "dam"
                ' Goes through the Dam getter, so the reply is always a number or "min,max", never
                ' empty.
                Return Dam
            Case "dye"
                Return Dye
            Case "type"
                Return xType
            Case "dupeitem"
                Return xDupeItem
            Case "dupelist"
                Return xDupelist
            Case "skill"
                Return xSkill
            Case "speed"
                Return xSpeed
            Case "reqstr"
                Return xReqStr
            Case "twohands"
                ' Returns the stored text ("True"/"False" after SetProperty), not the "y"/"n" form
                ' of the TwoHands getter.
                Return xTwohands
            Case "value"
                Return xValeur
            Case "pile"
                Return xPile
            Case "layer"
                Return xLayer
            Case "replicate"
                Return xReplicate
            Case "range"
                Return xRange
            Case "flip"
                Return xFlip
            Case "resources"
                Return xResources
            Case "resources2"
                Return xResources2

            Case "skillmake"
                Return xSkillmake

            Case "armor"
                Return xArmor

            Case "category"
                Return xCategory

            Case "subsection"
                Return xSubsection

            Case "description"
                Return xDescription

            ' An unknown key is logged and the function ends by returning Output, which is never
            ' assigned and so is Nothing.
            Case Else
                sConsole.WriteLine("Erreur, incapable de définir '" & Name & "'")

        End Select


        Return Output
    End Function
    ''' <summary>
    ''' Stores one "key=value" pair read from a script, matching the key without regard to case. The
    ''' line number is used only in the error message for an unknown key. Nothing is ever returned,
    ''' so callers get Nothing.
    ''' </summary>
    Public Overrides Function SetProperty(ByVal Name As String, ByVal Value As String, ByVal line As Integer) As Object
        ' Nothing becomes "" so the Trim calls and comparisons below cannot fail on a missing
        ' value.
        If Value Is Nothing Then Value = ""
        Value = Value.Trim
        Select Case Name.Trim.ToLower
            Case "baseid"
                xBaseID = Value
            Case "defname"
                xDefname = Value
            Case "defname2"
                xDefname2 = Value
            Case "id"
                xID = Value
            Case "name"
                xName = Value
            Case "tspeech"
                xTSpeech = Value
            Case "tdata1"
                xTdata1 = Value
            Case "tdata2"
                xTdata2 = Value
            Case "tdata3"
                xTdata3 = Value
            Case "tdata4"
                xTdata4 = Value
            Case "component" ' alias qu'on utilise plus
                xMultiRegion = Value
            Case "multiregion"
                xMultiRegion = Value
            Case "weight"
                ' Dots become commas, so "2.5" is stored as "2,5"; GetScript writes it back in
                ' that form.
                xWeight = Replace(Value.Trim, ".", ",")
            Case "dam"
                ' Goes through the Dam setter, so "3,7" becomes min 3 and max 7, and text that is
                ' not a number throws from CInt.
                Dam = Value
            Case "dye"
                xDye = Value
            Case "type"
                xType = Value
            Case "dupeitem"
                xDupeItem = Value
            Case "dupelist"
                xDupelist = Value
            Case "skill"
                xSkill = Value
            Case "speed"
                xSpeed = Value
            Case "reqstr"
                xReqStr = Value
            Case "twohands"
                ' Only lowercase "y" and "n" are recognised. The Boolean True or False is turned
                ' into the string "True" or "False"; any other value clears the field. Traced: "y"
                ' is stored as "True", and the TwoHands getter then gives "y".
                If Value.Trim = "y" Then
                    xTwohands = True
                ElseIf Value.Trim = "n" Then
                    xTwohands = False
                Else
                    xTwohands = Nothing
                End If
            Case "value"
                xValeur = Value
            Case "pile"
                xPile = Value
            Case "layer"
                xLayer = Value
            Case "replicate"
                xReplicate = Value
            Case "range"
                xRange = Value
            Case "flip"
                xFlip = Value
            Case "resources"
                xResources = Value
            Case "resources2"
                xResources2 = Value
            Case "skillmake"
                xSkillmake = Value

            Case "armor"
                xArmor = Value

            Case "category"
                xCategory = Value.Trim
            Case "subsection"
                xSubsection = Value.Trim
            Case "description"
                xDescription = Value.Trim

            Case Else
                sConsole.WriteLine("Erreur, incapable de définir '" & Name & "' à la ligne " & line)

        End Select

    End Function
    Public Function Clone() As CItemDef
        Dim NewItem As New CItemDef()
        NewItem.Armor = Armor
        NewItem.BaseID = BaseID
        NewItem.Category = Category
        NewItem.Dam = Dam
        NewItem.DefName = DefName
        NewItem.DefName2 = DefName2
        NewItem.Description = Description
        NewItem.DupeItem = DupeItem
        NewItem.Dupelist = Dupelist
        NewItem.Dye = Dye
        NewItem.DispID = DispID

        ' The colour lives in these event lines, so copying them also copies Color; no separate
        ' colour assignment is needed.
        NewItem.Events = New ArrayList
        For Each ev As CEvent In Events
            Dim Event2 As New CEvent
            Event2.Name = ev.Name
            For Each line As String In ev.Lines
                Event2.Lines.Add(line.ToString)
            Next
            NewItem.Events.Add(Event2)
        Next

        NewItem.Flip = Flip
        NewItem.ID = ID
        NewItem.Layer = Layer
        NewItem.MultiRegion = MultiRegion
        NewItem.Name = Name
        NewItem.Pile = Pile
        NewItem.Range = Range
        NewItem.Replicate = Replicate
        NewItem.ReqStr = ReqStr
        NewItem.Resources = Resources
        NewItem.Resources2 = Resources2
        NewItem.Skill = Skill
        NewItem.Skillmake = Skillmake
        NewItem.Speed = Speed
        NewItem.Subsection = Subsection

        ' Tags are rebuilt through SetTagValue on a fresh list instead of sharing the source CTag
        ' objects.
        NewItem.Tags = New ArrayList
        For Each tg As CTag In Tags
            NewItem.SetTagValue(tg.Name, tg.Value)
        Next

        NewItem.Tdata1 = Tdata1
        NewItem.Tdata2 = Tdata2
        NewItem.Tdata3 = Tdata3
        NewItem.Tdata4 = Tdata4
        NewItem.TSpeech = TSpeech
        NewItem.TwoHands = TwoHands
        NewItem.Type = Type
        NewItem.Valeur = Valeur
        NewItem.Weight = Weight
        Return NewItem
    End Function
    Public Property Color() As String
        Get
            For Each e As CEvent In Events
                If e.Name.ToLower.Trim = "@create" Then
                    For Each line As String In e.Lines
                        If Left(line.ToLower.Trim, 5) = "color" Then
                            Return GetValueAfter("color", line)
                        End If
                    Next
                End If
            Next
        End Get
        Set(ByVal Value As String)

            ' When @Create exists, the last of its lines containing "color" anywhere (any case) is
            ' replaced with "  Color=value"; if none does, that line is added at the end. Without
            ' @Create a new event holding only that line is created. Example: lines "  Color=021"
            ' and "  Attr=x" set to "0481" turn the first line into "  Color=0481".
            If IsEventDefined("@Create") Then
                For Each e As CEvent In Events
                    If e.Name.ToLower.Trim = "@create" Then
                        Dim DefaultColors As Boolean = False
                        Dim nb As Integer
                        Dim i As Integer
                        For Each line As String In e.Lines
                            ' nb keeps the index of the last match, since each later match
                            ' overwrites it; i counts from 0 in step with the lines.
                            If InStr(line.ToLower, "color") Then
                                DefaultColors = True
                                nb = i
                            End If
                            i += 1
                        Next
                        If Not DefaultColors Then
                            e.Lines.Add("  Color=" & Value)
                        Else
                            e.Lines(nb) = "  Color=" & Value
                        End If
                    End If
                Next
            Else
                Dim c As New CEvent
                c.Name = "@Create"
                c.Lines.Add("  Color=" & Value)
                Events.Add(c)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Writes the definition back as script lines: the "[ItemDef BaseID]" header, one "Key=value"
    ''' line for each non-empty field in a fixed order, tags that have a value, then each event.
    ''' Reading these lines back through SetProperty restores the same fields.
    ''' </summary>
    Public Function GetScript() As String()
        Dim sw As New ArrayList
        sw.Add("[ItemDef " & BaseID & "]")
        If Not xName Is Nothing Then If xName <> "" Then sw.Add("Name=" & xName)
        If Not xDefname Is Nothing Then If xDefname <> "" Then sw.Add("Defname=" & xDefname)
        If Not xDefname2 Is Nothing Then If xDefname2 <> "" Then sw.Add("Defname2=" & xDefname2)
        If Not xID Is Nothing Then If xID <> "" Then sw.Add("ID=" & xID)
        If Not xType Is Nothing Then If xType <> "" Then sw.Add("Type=" & xType)
        If Not xTSpeech Is Nothing Then If xTSpeech <> "" Then sw.Add("TSpeech=" & xTSpeech)

        If Not xArmor Is Nothing Then If xArmor <> "" Then sw.Add("Armor=" & xArmor)
        ' Goes through the Dam getter, and skips "0", which is what an item with no damage set
        ' gives.
        If Not Dam Is Nothing Then If Dam <> "" And Dam <> "0" Then sw.Add("Dam=" & Dam)
        If Not xWeight Is Nothing Then If xWeight <> "" Then sw.Add("Weight=" & xWeight)

        If Not xResources Is Nothing Then If xResources <> "" Then sw.Add("Resources=" & xResources)
        If Not xResources2 Is Nothing Then If xResources2 <> "" Then sw.Add("Resources2=" & xResources2)

        If Not xSpeed Is Nothing Then If xSpeed <> "" Then sw.Add("Speed=" & xSpeed)
        If Not xValeur Is Nothing Then If xValeur <> "" Then sw.Add("Value=" & xValeur)
        If Not xSkillmake Is Nothing Then If xSkillmake <> "" Then sw.Add("Skillmake=" & xSkillmake)
        If Not xSkill Is Nothing Then If xSkill <> "" Then sw.Add("Skill=" & xSkill)
        If Not xFlip Is Nothing Then If xFlip <> "" Then sw.Add("Flip=" & xFlip)
        If Not xDye Is Nothing Then If xDye <> "" Then sw.Add("Dye=" & xDye)
        ' Written through the TwoHands getter, so a stored "True" comes out as "Twohands=y", and
        ' text it does not recognise comes out as an empty "Twohands=".
        If Not xTwohands Is Nothing Then If xTwohands <> "" Then sw.Add("Twohands=" & TwoHands)

        If Not xRange Is Nothing Then If xRange <> "" Then sw.Add("Range=" & xRange)
        If Not xReplicate Is Nothing Then If xReplicate <> "" Then sw.Add("Replicate=" & xReplicate)
        If Not xPile Is Nothing Then If xPile <> "" Then sw.Add("Pile=" & xPile)
        If Not xReqStr Is Nothing Then If xReqStr <> "" Then sw.Add("ReqStr=" & xReqStr)

        If Not xLayer Is Nothing Then If xLayer <> "" Then sw.Add("Layer=" & xLayer)

        If Not xTdata1 Is Nothing Then If xTdata1 <> "" Then sw.Add("TData1=" & xTdata1)
        If Not xTdata2 Is Nothing Then If xTdata2 <> "" Then sw.Add("TData2=" & xTdata2)
        If Not xTdata3 Is Nothing Then If xTdata3 <> "" Then sw.Add("TData3=" & xTdata3)
        If Not xTdata4 Is Nothing Then If xTdata4 <> "" Then sw.Add("TData4=" & xTdata4)

        If Not xDupeItem Is Nothing Then If xDupeItem <> "" Then sw.Add("DupeItem=" & xDupeItem)
        If Not xDupelist Is Nothing Then If xDupelist <> "" Then sw.Add("DupeList=" & xDupelist)

        For Each t As CTag In Tags
            If t.Value <> "" Then sw.Add("Tag." & t.Name & "=" & t.Value)
        Next
        ' A blank line is added before Category only when Category is written.
        If Not xCategory Is Nothing Then If xCategory <> "" Then sw.Add("") : sw.Add("Category=" & xCategory)
        If Not xSubsection Is Nothing Then If xSubsection <> "" Then sw.Add("Subsection=" & xSubsection)
        If Not xDescription Is Nothing Then If xDescription <> "" Then sw.Add("Description=" & xDescription)

        ' Each event is written after a blank line as "ON=name" followed by its lines as they are
        ' stored, indentation included.
        For Each e As CEvent In Events
            sw.Add("")
            sw.Add("ON=" & e.Name)
            For Each line As String In e.Lines
                sw.Add(line)
            Next
        Next
        ' The ArrayList is copied into a String array that grows by one slot per line; out(-1)
        ' starts it with no elements.
        Dim out(-1) As String
        For Each ln As String In sw
            ReDim Preserve out(UBound(out) + 1)
            out(UBound(out)) = ln
        Next

        Return out
    End Function
    ''' <summary>
    ''' Compares Type with CompType ignoring case; an unset Type gives False.
    ''' </summary>
    Public Function IsType(ByVal CompType As String) As Boolean
        Dim output As Boolean
        If Not Type Is Nothing Then
            If Type.ToLower = LCase(CompType) Then
                output = True
            Else
                output = False
            End If
        End If
        Return output
    End Function
    ''' <summary>
    ''' Gives every item in every script file its numeric DispID and must run before GetImage. A hex
    ''' or numeric ID is parsed directly; otherwise ID is taken as another item's defname and that
    ''' item's BaseID is parsed. A hex or decimal BaseID on the item itself then overrides whatever
    ''' ID gave. Only BaseIDs are read from other items, never their DispID, so the order of files
    ''' and items does not matter.
    ''' </summary>
    Public Shared Sub InitItemsDispID(ByVal scpFiles As ArrayList)
        For Each scpFile As CScriptFile In scpFiles
            For Each Item As CItemDef In scpFile.Items
                ' Stays 0 when nothing resolves, which makes GetImage log the item and return
                ' Nothing.
                Dim newID As Integer = 0

                If Not Item.ID Is Nothing Then
                    If scpFile.IsHexaDecimal(Item.ID) Or IsNumeric(Item.ID) Then
                        If scpFile.IsHexaDecimal(Item.ID) Then
                            newID = scpFile.HexaToNumeric(Item.ID)
                        Else
                            newID = CInt(Item.ID)
                        End If
                    Else
                        ' The reference is followed one level only: the target's BaseID must
                        ' itself be numeric or hex, or an error is logged.
                        Dim itm As CItemDef = GetItem(Item.ID, scpFiles)
                        If itm Is Nothing Then
                            sConsole.DEBUG_ERR("Erreur, impossible de trouvé le ID de l'item : " & Item.BaseID)
                        Else
                            If IsNumeric(itm.BaseID) Or scpFile.IsHexaDecimal(itm.BaseID) Then
                                newID = scpFile.HexaToNumeric(itm.BaseID)
                            Else
                                sConsole.DEBUG_ERR("Erreur, impossible de trouvé le ID de l'item : " & itm.BaseID & " -> " & Item.BaseID)
                            End If
                        End If
                    End If
                End If

                ' The item's own numeric BaseID wins over the value worked out from ID.
                If scpFile.IsHexaDecimal(Item.BaseID) Or scpFile.IsDecimal(Item.BaseID) Then
                    newID = scpFile.HexaToNumeric(Item.BaseID)
                End If
                Item.DispID = newID
            Next

        Next
    End Sub
    ''' <summary>
    ''' Finds an item across all script files. A first pass matches DefName or DefName2 without
    ''' regard to case, so defnames win over BaseIDs. A second pass compares BaseID as stored with
    ''' the lowercased, trimmed query, so a BaseID containing capitals never matches. Returns
    ''' Nothing when neither pass finds it.
    ''' </summary>
    Public Shared Function GetItem(ByVal DefName As String, ByVal scpFiles As ArrayList) As CItemDef
        DefName = DefName.ToLower.Trim

        For Each scpFile As CScriptFile In scpFiles
            For Each Itm As CItemDef In scpFile.Items
                If Not Itm.DefName Is Nothing Then
                    If Itm.DefName.ToLower = DefName Then Return Itm
                End If
                If Not Itm.DefName2 Is Nothing Then
                    If Itm.DefName2.ToLower = DefName Then Return Itm
                End If
            Next
        Next
        For Each scpFile As CScriptFile In scpFiles
            For Each Itm As CItemDef In scpFile.Items
                If Itm.BaseID = DefName Then Return Itm
            Next
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the item itself when its BaseID is hex or numeric, otherwise the item named by its
    ''' non-empty ID through GetItem; with no ID it falls off the end and returns Nothing.
    ''' </summary>
    Private Function GetDispID(ByVal Item As CItemDef, ByVal scpfiles As ArrayList) As CItemDef
        If IsHexaDecimal(Item.BaseID) Then Return Item
        If IsNumeric(Item.BaseID) Then Return Item

        If Not Item.ID Is Nothing Then
            If Item.ID <> "" Then Return GetItem(Item.ID, scpfiles)
        End If
    End Function
End Class
