''' <summary>
''' Holds one item definition read from a script section. SetProperty and GetProperty map trimmed,
''' case-insensitive key names onto string fields, and GetScript writes those fields back as an
''' "[ItemDef baseid]" block of key=value lines. InitializeItem resolves the numeric graphic DispID
''' from BaseID or ID, and may follow ID references through other definitions, which must already be
''' in ScriptFile.World.Items. GetFinalName and GetImage then read tiledata names and static art by
''' DispID. Resources and Skillmake text is parsed lazily into cached arrays, and their property
''' setters clear those caches.
''' </summary>
<SerializableAttribute()> Public Class CItemDef
    Inherits CObjBase

    Public Event LogEvent(ByVal message As String)
    ''' <summary>
    ''' Holds either a numeric or hexadecimal graphic number, or the BaseID or defname of another
    ''' definition. InitializeItem uses it to find DispID, and falls back to BaseID when it is
    ''' empty. SetProperty stores it in lower case.
    ''' </summary>
    Public ID As String = ""
    Public attachedEvents As ArrayList = New ArrayList()
    ''' <summary>
    ''' Parsed form of xResources. GetResourcesList builds it on its first successful read and
    ''' reuses it until the Resources setter sets it back to Nothing.
    ''' </summary>
    Private xResourcesList As CItemResource() = Nothing
    ''' <summary>
    ''' Parsed form of xSkillmake. GetSkillMakeList builds it on its first successful read and
    ''' reuses it until the Skillmake setter sets it back to Nothing.
    ''' </summary>
    Private xSkillMakeList As CSkillMakeValue() = Nothing
    ''' <summary>
    ''' Comma-separated resource entries. Each entry is an item reference with an optional count
    ''' before or after it, for example "3 i_ingot_iron, i_log".
    ''' </summary>
    Protected xResources As String = ""
    Protected xType, xRange, xReplicate, xReqStr, xTSpeech As String
    Protected xMore1 As String = ""
    Protected xMore2 As String = ""
    Protected xFlip As String
    ''' <summary>
    ''' Numeric graphic number resolved by InitializeItem. A value of 0 makes GetImage return
    ''' Nothing and makes GetFinalName skip the tiledata name.
    ''' </summary>
    Public DispID As Integer
    ''' <summary>
    ''' Damage bounds, written only through the Dam setter. Both start at 0, so an item without a
    ''' dam line reads back as "0".
    ''' </summary>
    Protected xMaxDam, xMinDam As Integer
    Protected xValeur, xArmor, xSpeed As String
    Protected xTwohands, xWeight, xSkill As String
    ''' <summary>
    ''' Comma-separated skill requirements in the same count-and-name form as xResources, parsed by
    ''' GetSkillMakeList.
    ''' </summary>
    Protected xSkillmake As String = ""
    Protected xDupelist, xDupeItem As String
    Protected xTdata1, xTdata2, xTdata3, xPile, xTdata4 As String
    Protected xMultiRegion, xDye, xLayer As String
    ''' <summary>
    ''' Numeric category and subsection numbers, -1 until assigned. They are separate from the
    ''' Category and Subsection text, and GetScript does not write them.
    ''' </summary>
    Private xCategoryID As Integer = -1 : Private xSubsectionID As Integer = -1

    ''' <summary>
    ''' Picks the display name. A non-empty Name wins; otherwise the tiledata name for DispID is
    ''' used when DispID is positive; otherwise the result is an empty string. With SupressAmountKey
    ''' set, everything from the first '%' on is cut, so "bottle%s" becomes "bottle" and a name with
    ''' no '%' is kept whole.
    ''' </summary>
    Public Function GetFinalName(ByVal SupressAmountKey As Boolean) As String
        Dim finalName As String = ""

        ' - Obtention du nom depuis le defname si c'est différent de rien	
        If Not Name = "" Then
            finalName = Name
        ElseIf DispID > 0 Then
            ' - Obtention du nom depuis le tiledata
            Dim td As Ultima.ItemData = ScriptFile.World.Server.cache_Tiledata.GetTileData(DispID)
            finalName = td.m_Name
        End If

        ' - Suppression de toutes les clefs possibles
        If SupressAmountKey Then
            Dim i As Integer = finalName.IndexOf("%")
            ' A '%' in the first position leaves an empty name.
            If i >= 0 Then
                finalName = finalName.Substring(0, i)
            End If
        End If
        Return finalName
    End Function
    ''' <summary>
    ''' Parses xResources into CItemResource objects once and caches them. It returns Nothing when
    ''' the text is blank. It also returns Nothing when any entry has two or more words and neither
    ''' of the first two is numeric; in that case the entry is logged, nothing is cached, and the
    ''' next read parses again from scratch.
    ''' </summary>
    Public ReadOnly Property GetResourcesList() As CItemResource()
        Get

            'Si aucune valeur n'est spécifié, on retourne un tableau vide
            If xResources.Trim = "" Then Return Nothing

            'Vérifie si le tableau n'est pas déjà traité
            If Not xResourcesList Is Nothing Then Return xResourcesList

            Dim toReturn As CItemResource() = New CItemResource() {}
            Dim dataElement() As String, itemResource As CItemResource
            Dim item As String

            ' The text is split again on each pass, but the loop bound and the entry index come
            ' from the same split, so they line up. An empty entry between two commas passes
            ' through as a one-word item with an empty name.
            For i As Integer = 0 To xResources.Split(",").Length - 1

                'Obtention des propriétés du ressource
                Dim resource As String = xResources.Split(",")(i).Trim
                ' Traced examples: "3 i_ingot_iron" gives amount 3 and item i_ingot_iron,
                ' "i_ingot_iron 3" gives the same result, and "i_log" gives amount 1. Any words
                ' after the second are ignored.
                Dim cAmount As Integer = 1
                item = ""
                dataElement = resource.Split(" ")
                If dataElement.Length = 1 Then
                    'Si il y a seulement un seul élément, alors c'est que c'est l'item et qu'il n'y a pas d'amount spécifié (je crois)
                    cAmount = 1
                    item = resource
                Else

                    'Si le premier terme est numérique, alors c'est l'amount, donc le second est l'ID
                    If IsNumeric(dataElement(0)) Then
                        ' The numeric text is converted implicitly to Integer on assignment.
                        cAmount = dataElement(0)
                        item = dataElement(1)
                    ElseIf IsNumeric(dataElement(1)) Then
                        'Par contre si le second terme est numérique, alors c'est que le premier terme est l'ID
                        cAmount = dataElement(1)
                        item = dataElement(0)
                    Else
                        'Sinon,et ben call merde alors
                        CLog.Log(ScriptFile, 0, "ERROR in GetResourcesList -> '" + resource + "' ITEMBASEID = " + BaseID)
                        Return Nothing
                    End If
                End If

                'création de l'objet CItemResource et sauvegarde de celui-ci dans le tableau.
                itemResource = New CItemResource
                itemResource.Number = cAmount
                ' GetItem searches the world's items by BaseID or defname. When nothing matches,
                ' Item is Nothing, while ObjectID still keeps the raw reference text.
                itemResource.Item = CItemDef.GetItem(item, ScriptFile.World)
                itemResource.ObjectID = item
                ' The array grows by one slot per entry, so its final length equals the number of
                ' entries.
                ReDim Preserve toReturn(toReturn.Length)
                toReturn(UBound(toReturn)) = itemResource
            Next
            xResourcesList = toReturn
            Return xResourcesList
        End Get
    End Property
    ''' <summary>
    ''' Parses xSkillmake into CSkillMakeValue objects the same way, caching them until the
    ''' Skillmake setter clears the cache. A lone word is a skill with amount -1. A word counts as
    ''' the amount when IsNumeric accepts it or it contains a '.', and its value then comes from
    ''' Eval. An entry where neither of the first two words qualifies is logged, and the whole read
    ''' returns Nothing without caching.
    ''' </summary>
    Public ReadOnly Property GetSkillMakeList() As CSkillMakeValue()
        Get

            'Si aucune valeur n'est spécifié, on retourne un tableau vide
            If xSkillmake.Trim = "" Then Return Nothing

            'Vérifie si le tableau n'est pas déjà traité
            If Not xSkillMakeList Is Nothing Then Return xSkillMakeList
            Dim toReturn As CSkillMakeValue() = New CSkillMakeValue() {}
            Dim dataElement() As String, skillMake As CSkillMakeValue
            Dim skill As String
            For i As Integer = 0 To xSkillmake.Split(",").Length - 1

                Dim sSkill As String = xSkillmake.Split(",")(i).Trim
                skill = ""
                dataElement = sSkill.Split(" ")

                Dim amount As Integer
                If dataElement.Length = 1 Then
                    'Si il y a seulement un seul élément, alors c'est que c'est le skill et qu'il n'y a pas d'amount spécifié (je crois)
                    amount = -1
                    skill = sSkill
                Else

                    'Si le premier terme est numérique, alors c'est l'amount, donc le second est l'ID
                    If IsNumeric(dataElement(0)) Or InStr(dataElement(0), ".") Then
                        amount = Eval(dataElement(0))
                        skill = dataElement(1)

                    ElseIf IsNumeric(dataElement(1)) Or InStr(dataElement(1), ".") Then
                        'Par contre si le second terme est numérique, alors c'est que le premier terme est l'ID
                        amount = Eval(dataElement(1))
                        skill = dataElement(0)
                    Else
                        'Sinon,et ben call merde alors
                        CLog.Log(ScriptFile, 0, "ERROR in GetSkillMakeList -> '" + sSkill + "' ITEMBASEID = " + BaseID)
                        Return Nothing
                    End If
                End If

                'Création de l'objet CSkillMakeValue et sauvegarde de celui-ci dans le tableau.
                skillMake = New CSkillMakeValue
                skillMake.Number = amount

                ' Compares the text with each skill's Key or Defname, ignoring case. The loop
                ' keeps going after a match, so when several skills match, the last one wins. When
                ' none matches, Skill is never assigned and only ObjectID records the text.
                For Each objSkill As CSkill In ScriptFile.World.Skills.Skills
                    If objSkill.Key.ToLower = skill.ToLower Then
                        skillMake.Skill = objSkill
                    Else
                        If objSkill.Defname.ToLower = skill.ToLower Then
                            skillMake.Skill = objSkill
                        End If
                    End If
                Next
                skillMake.ObjectID = skill
                ReDim Preserve toReturn(toReturn.Length)
                toReturn(UBound(toReturn)) = skillMake
            Next
            xSkillMakeList = toReturn
            Return xSkillMakeList
        End Get
    End Property
    Public Property Resources() As String
        Get
            Return Me.xResources
        End Get
        Set(ByVal Value As String)
            Me.xResources = Value
            ' Dropping the cached list makes GetResourcesList parse the new text on its next read.
            Me.xResourcesList = Nothing
        End Set
    End Property
    Public Property Type() As String
        Get
            ' Appending "" turns an unset type into an empty string, so Type never returns
            ' Nothing. IsType and IsWearable rely on this when they call ToLower.
            Return Me.xType & ""
        End Get
        Set(ByVal Value As String)
            Me.xType = Value
        End Set
    End Property
    Public Property Range() As String
        Get
            Return Me.xRange
        End Get
        Set(ByVal Value As String)
            Me.xRange = Value
        End Set
    End Property
    Public Property Replicate() As String
        Get
            Return Me.xReplicate
        End Get
        Set(ByVal Value As String)
            Me.xReplicate = Value
        End Set
    End Property
    Public Property ReqStr() As String
        Get
            Return Me.xReqStr
        End Get
        Set(ByVal Value As String)
            Me.xReqStr = Value
        End Set
    End Property
    Public Property TSpeech() As String
        Get
            ' An unset value reads as an empty string. Flip, Valeur, Armor, Speed, Weight, Skill
            ' and Skillmake follow the same pattern.
            If Not xTSpeech Is Nothing Then
                Return Me.xTSpeech
            Else
                Return ""
            End If
        End Get

        Set(ByVal Value As String)
            Me.xTSpeech = Value
        End Set
    End Property
    Public Property More1() As String
        Get
            Return Me.xMore1
        End Get
        Set(ByVal Value As String)
            Me.xMore1 = Value
        End Set
    End Property
    Public Property More2() As String
        Get
            Return Me.xMore2
        End Get
        Set(ByVal Value As String)
            Me.xMore2 = Value
        End Set
    End Property
    Public Property Flip() As String
        Get
            If Not xFlip Is Nothing Then
                Return Me.xFlip
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            Me.xFlip = Value
        End Set
    End Property

    Public Function GetImage(ByVal serv As CServer) As Drawing.Bitmap
        Dim iTiledataID As Integer = Me.DispID
        Dim ColorKey As String = Me.Color
        Dim ColorID As Integer
        If iTiledataID = 0 Then
            Console.WriteLine("ERREUR de traitement d'image de l'item = " & Me.Defname & " (" & Me.Name & ") [DISPID = 0]")
            Return Nothing
        End If

        'Lecture de l'image
        Dim itemimage As Drawing.Bitmap = Ultima.Art.GetStatic(iTiledataID) 'Image de l'item

        'Obtention de la colorisation
        If Not ColorKey Is Nothing Then
            If Not (ColorKey = "0" Or ColorKey = "") Then
                If IsNumeric(ColorKey) Or IsHexaDecimal(ColorKey) Then
                    ColorID = CInt(HexaToNumeric(ColorKey))
                Else
                    Dim val As String = ColorKey
                    ColorKey = serv.GetDefnameValue(val)
                    If Not ColorKey Is Nothing Then
                        ColorID = CInt(HexaToNumeric(ColorKey))
                    Else
                        Console.WriteLine("ERREUR de DEFNAME -> Incapable de résoudre '" & val & "'")
                    End If
                End If
            End If
        End If

        'Vérifie si itemimage = Nothing -> Affichage d'un message To Prevenir d'erreurs
        If itemimage Is Nothing Then
            Console.WriteLine("ERREUR de traitement d'image du ID = " & Me.NumericToHexa(iTiledataID) & " (" & iTiledataID & ") [" & Me.Name & "]")
            Return Nothing
        End If

        If ColorID > 0 Then
            Console.WriteLine("Coloration de " & BaseID & " " & NumericToHexa(ColorID))
            Dim Hue As Ultima.Hue = Ultima.Hues.GetHue(ColorID - 1)
            Hue.ApplyTo(itemimage, False)
        End If

        'Retour de la fonction
        Return itemimage
    End Function
    ''' <summary>
    ''' Reads back as a single number when the bounds are equal or the minimum exceeds the maximum,
    ''' and as "min,max" otherwise. Traced: setting "3,7" stores 3 and 7 and reads "3,7"; setting
    ''' "5" stores 5 twice and reads "5"; setting "9,4" stores min 9 and max 4 and reads "4".
    ''' </summary>
    Public Property Dam() As String
        Get
            If xMaxDam = xMinDam Or xMinDam > xMaxDam Then 'Si le MinDam et le MaxDam sont egaux alors  
                Return xMaxDam
            Else
                Return (xMinDam & "," & xMaxDam)
            End If

        End Get
        Set(ByVal Value As String)
            ' When there is a comma, only the first two parts are used. Each part goes through
            ' CInt, so non-numeric or empty text throws instead of being stored.
            If InStr(Value, ",") Then
                Dim damSplit As String() = Split(Value, ",")
                xMinDam = CInt(damSplit(0))
                xMaxDam = CInt(damSplit(1))
            Else
                xMinDam = CInt(Value)
                xMaxDam = CInt(Value)
            End If
        End Set
    End Property
    Public Property Valeur() As String
        Get
            If Not xValeur Is Nothing Then
                Return Me.xValeur
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            Me.xValeur = Value
        End Set
    End Property
    Public Property Armor() As String
        Get
            If Not xArmor Is Nothing Then
                Return Me.xArmor
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            Me.xArmor = Value
        End Set
    End Property
    Public Property Speed() As String
        Get
            If Not xSpeed Is Nothing Then
                Return Me.xSpeed
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            Me.xSpeed = Value
        End Set
    End Property
    ''' <summary>
    ''' Normalizes the stored text, ignoring case. "true", "y" and "1" read as "y"; "false", "n" and
    ''' "0" read as "n"; anything else, including Nothing, reads as an empty string. SetProperty
    ''' stores Booleans as "True" or "False", which this turns back into y or n.
    ''' </summary>
    Public Property TwoHands() As String
        Get
            If xTwohands Is Nothing Then
                Return ""
            Else
                Dim val As String = xTwohands.ToLower
                If val = "true" Then
                    Return "y"
                ElseIf val = "y" Then
                    Return "y"
                ElseIf val = "false" Then
                    Return "n"
                ElseIf val = "n" Then
                    Return "n"
                ElseIf val = "1" Then
                    Return "y"
                ElseIf val = "0" Then
                    Return "n"
                Else
                    Return ""
                End If
            End If
        End Get
        Set(ByVal Value As String)
            xTwohands = Value
        End Set
    End Property
    Public Property Weight() As String
        Get
            If Not xWeight Is Nothing Then
                Return Me.xWeight
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            Me.xWeight = Value
        End Set
    End Property
    Public Property Skill() As String
        Get
            If Not xSkill Is Nothing Then
                Return Me.xSkill
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            Me.xSkill = Value
        End Set
    End Property
    Public Property Skillmake() As String
        Get
            If Not xSkillmake Is Nothing Then
                Return Me.xSkillmake
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            Me.xSkillmake = Value
            ' Dropping the cached list makes GetSkillMakeList parse the new text on its next read.
            Me.xSkillMakeList = Nothing
        End Set
    End Property
    Public Property Dupelist() As String
        Get
            Return Me.xDupelist
        End Get
        Set(ByVal Value As String)
            ' Appending "" stores an empty string in place of Nothing, so this property never
            ' returns Nothing after being set.
            Me.xDupelist = Value & ""
        End Set
    End Property
    Public Property DupeItem() As String
        Get
            Return Me.xDupeItem
        End Get
        Set(ByVal Value As String)
            Me.xDupeItem = Value & ""
        End Set
    End Property
    Public Property Tdata1() As String
        Get
            Return Me.xTdata1
        End Get
        Set(ByVal Value As String)
            Me.xTdata1 = Value
        End Set
    End Property
    Public Property Tdata2() As String
        Get
            Return Me.xTdata2
        End Get
        Set(ByVal Value As String)
            Me.xTdata2 = Value
        End Set
    End Property
    Public Property Tdata3() As String
        Get
            Return Me.xTdata3
        End Get
        Set(ByVal Value As String)
            Me.xTdata3 = Value
        End Set
    End Property
    Public Property Pile() As String
        Get
            Return Me.xPile
        End Get
        Set(ByVal Value As String)
            Me.xPile = Value
        End Set
    End Property
    Public Property Tdata4() As String
        Get
            Return Me.xTdata4
        End Get
        Set(ByVal Value As String)
            Me.xTdata4 = Value
        End Set
    End Property
    Public Property MultiRegion() As String
        Get
            Return Me.xMultiRegion
        End Get
        Set(ByVal Value As String)
            Me.xMultiRegion = Value
        End Set
    End Property
    Public Property Dye() As String
        Get
            Return Me.xDye
        End Get
        Set(ByVal Value As String)
            Me.xDye = Value
        End Set
    End Property
    Public Property Layer() As String
        Get
            Return Me.xLayer
        End Get
        Set(ByVal Value As String)
            Me.xLayer = Value
        End Set
    End Property

    ''' <summary>
    ''' Looks up a script key, trimmed and case-insensitive, and returns the stored text. Most keys
    ''' return the raw field, which can be Nothing when it was never set. Dam and dye go through
    ''' their properties, and component and multiregion are two names for the same field. An unknown
    ''' key is logged against the given script line and yields an empty string.
    ''' </summary>
    Public Overrides Function GetProperty(ByVal propertyName As String, ByVal Line As Integer) As String
        Select Case propertyName.Trim.ToLower
            Case "baseid" : Return BaseID
            Case "defname" : Return Defname
            Case "defname2" : Return Defname2
            Case "id" : Return ID
            Case "name" : Return Name
            Case "tspeech" : Return xTSpeech
            Case "tdata1" : Return xTdata1
            Case "tdata2" : Return xTdata2
            Case "tdata3" : Return xTdata3
            Case "tdata4" : Return xTdata4
            Case "component" : Return xMultiRegion
            Case "multiregion" : Return xMultiRegion
            ' The test goes through the Weight property, which maps Nothing to "", so an unset
            ' weight returns "" here rather than Nothing.
            Case "weight" : If Weight <> "" Then Return xWeight Else Return ""
            Case "dam" : Return Me.Dam
            Case "dye" : Return Me.Dye
            Case "type" : Return Me.xType
            Case "dupeitem" : Return Me.xDupeItem
            Case "dupelist" : Return Me.xDupelist
            Case "skill" : Return Me.xSkill
            Case "speed" : Return Me.xSpeed
            Case "reqstr" : Return Me.xReqStr
            Case "twohands" : Return Me.xTwohands
            Case "value" : Return Me.xValeur
            Case "pile" : Return Me.xPile
            Case "layer" : Return Me.xLayer
            Case "replicate" : Return Me.xReplicate
            Case "range" : Return Me.xRange
            Case "flip" : Return Me.xFlip
            Case "resources" : Return Me.xResources
            Case "skillmake" : Return Me.xSkillmake
            Case "armor" : Return Me.xArmor
            Case "category" : Return Me.xCategory
            Case "subsection" : Return Me.xSubsection
            Case "description" : Return Me.xDescription
            Case "more1" : Return Me.xMore1
            Case "more2" : Return Me.xMore2
            Case Else
                CLog.Log(ScriptFile, Line, "unknown property '" & propertyName & "'")
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Stores one key=value pair from a script, trimming the value first. The identifier keys
    ''' baseid, defname, defname2 and id are lower-cased, which is what lets GetItem and
    ''' GetItemWithBaseID find them after they lower-case their own query. Unknown keys are logged
    ''' with the script line and otherwise ignored.
    ''' </summary>
    Public Overrides Sub SetProperty(ByVal propertyName As String, ByVal propertyValue As String, ByVal line As Integer)
        propertyValue = propertyValue.Trim
        Select Case propertyName.Trim.ToLower
            Case "baseid" : BaseID = propertyValue.ToLower
            Case "defname" : Defname = propertyValue.ToLower
            Case "defname2" : Defname2 = propertyValue.ToLower
            Case "id" : ID = propertyValue.ToLower
            Case "name" : Name = propertyValue
            ' Every '.' becomes ',', so "2.5" is stored as "2,5", and GetScript writes it back in
            ' that form.
            Case "weight" : xWeight = Replace(propertyValue.Trim, ".", ",")
            Case "type" : xType = propertyValue
            Case "dupeitem" : xDupeItem = propertyValue
            Case "dupelist" : xDupelist = propertyValue
            Case "skill" : xSkill = propertyValue
            Case "speed" : xSpeed = propertyValue
            ' Goes through the Dam setter, so the text is split into min and max here and can
            ' throw on non-numeric input.
            Case "dam" : Me.Dam = propertyValue
            Case "dye" : xDye = propertyValue
            Case "resources" : Me.xResources = propertyValue
            Case "category" : xCategory = propertyValue.Trim
            Case "subsection" : xSubsection = propertyValue.Trim
            Case "description" : xDescription = propertyValue.Trim
            Case "skillmake" : xSkillmake = propertyValue
            Case "armor" : xArmor = propertyValue
            Case "reqstr" : xReqStr = propertyValue
            ' Only lower-case "y" and "n" are recognized. Assigning True or False to the string
            ' field stores "True" or "False", and any other value clears it. Traced: "y" is stored
            ' as "True", TwoHands reads it as "y", and GetScript writes "Twohands=y".
            Case "twohands"
                If propertyValue.Trim = "y" Then
                    Me.xTwohands = True
                ElseIf propertyValue.Trim = "n" Then
                    Me.xTwohands = False
                Else
                    Me.xTwohands = Nothing
                End If
            ' Each tevents line adds another lower-cased entry, so repeated lines accumulate
            ' rather than replace each other.
            Case "tevents" : Me.TEvents.Add(propertyValue.ToLower)
            Case "value" : xValeur = propertyValue
            Case "pile" : xPile = propertyValue
            Case "layer" : xLayer = propertyValue
            Case "replicate" : xReplicate = propertyValue
            Case "range" : xRange = propertyValue
            Case "flip" : xFlip = propertyValue
            Case "tspeech" : xTSpeech = propertyValue
            Case "tdata1" : xTdata1 = propertyValue
            Case "tdata2" : xTdata2 = propertyValue
            Case "tdata3" : xTdata3 = propertyValue
            Case "tdata4" : xTdata4 = propertyValue
            Case "component" : xMultiRegion = propertyValue
            Case "multiregion" : xMultiRegion = propertyValue
            Case "more1" : xMore1 = propertyValue
            Case "more2" : xMore2 = propertyValue
            Case Else
                CLog.Log(ScriptFile, line, "unknown property '" & propertyName & "'")
        End Select
    End Sub
    ''' <summary>
    ''' Builds a separate copy by reading each public property into a fresh CItemDef. Because the
    ''' getters normalize, the copy can differ in form: unset TSpeech, Flip and similar fields
    ''' become "", a TwoHands of "True" becomes "y", and Dam is re-parsed from its text, so an
    ''' inverted range collapses to the maximum. The resource and skill caches start empty in the
    ''' copy.
    ''' </summary>
    Public Function Clone() As CItemDef
        Dim renvoi As New CItemDef
        renvoi.Armor = Me.Armor
        renvoi.BaseID = Me.BaseID
        renvoi.Category = Me.Category
        renvoi.Dam = Me.Dam
        renvoi.Defname = Me.Defname
        renvoi.Defname2 = Me.Defname2
        renvoi.Description = Me.Description
        renvoi.DupeItem = Me.DupeItem
        renvoi.Dupelist = Me.Dupelist
        renvoi.Dye = Me.Dye
        renvoi.DispID = Me.DispID
        renvoi.Color = Me.Color
        ' Events get new CEvent objects with copied names and lines, so editing the clone's event
        ' code leaves the source's event lists untouched.
        renvoi.Events = New ArrayList
        For Each evnt As CEvent In Me.Events
            Dim neventClone As New CEvent
            neventClone.Name = evnt.Name
            For Each eventLine As String In evnt.Lines
                neventClone.Lines.Add(eventLine.ToString)
            Next
            renvoi.Events.Add(neventClone)
        Next
        renvoi.Flip = Me.Flip
        renvoi.ID = Me.ID
        renvoi.Layer = Me.Layer
        renvoi.MultiRegion = Me.MultiRegion
        renvoi.Name = Me.Name
        renvoi.Pile = Me.Pile
        renvoi.Range = Me.Range
        renvoi.Replicate = Me.Replicate
        renvoi.ReqStr = Me.ReqStr
        renvoi.Resources = Me.Resources
        renvoi.Skill = Me.Skill
        renvoi.Skillmake = Me.Skillmake
        renvoi.Speed = Me.Speed
        renvoi.Subsection = Me.Subsection
        ' The clone's tag list is replaced by a new list and refilled name by name through
        ' SetTagValue.
        renvoi.Tags = New ArrayList
        For Each tg As CTag In Me.Tags
            renvoi.SetTagValue(tg.Name, tg.Value)
        Next
        For Each tevnt As String In Me.TEvents
            renvoi.TEvents.Add(tevnt)
        Next
        renvoi.Tdata1 = Me.Tdata1
        renvoi.Tdata2 = Me.Tdata2
        renvoi.Tdata3 = Me.Tdata3
        renvoi.Tdata4 = Me.Tdata4
        renvoi.TSpeech = Me.TSpeech
        renvoi.TwoHands = Me.TwoHands
        renvoi.Type = Me.Type
        renvoi.Valeur = Me.Valeur
        renvoi.Weight = Me.Weight
        renvoi.More1 = Me.More1
        renvoi.More2 = Me.More2
        ' Copies the attached event names into the clone's own list, so later additions to either
        ' list do not show up in the other.
        renvoi.attachedEvents.AddRange(Me.attachedEvents)
        Return renvoi
    End Function

    ''' <summary>
    ''' Renders the definition as script lines. It starts with a "[ItemDef baseid]" header, then
    ''' writes key=value lines in a fixed order, skipping any key whose value is Nothing or empty.
    ''' Tevents and events lines follow the fields, then tags, then a blank line before Category,
    ''' Subsection and Description. Each event block comes last, written as a blank line, "ON=name"
    ''' and its raw lines.
    ''' </summary>
    Public Function GetScript() As String()
        Dim myContent As ArrayList = New ArrayList ' Arraylist contenant l'objet
        myContent.Add("[ItemDef " & BaseID & "]") 'Add the header

        If Name IsNot Nothing Then
            If Not Name = "" Then myContent.Add("Name=" & Name)
        End If
        If Defname IsNot Nothing Then
            If Not Defname = "" Then myContent.Add("Defname=" & Defname)
        End If
        If Defname2 IsNot Nothing Then
            If Not Defname2 = "" Then myContent.Add("Defname2=" & Defname2)
        End If
        If Not ID = "" Then myContent.Add("ID=" & ID)
        If Not (xType Is Nothing) Then
            If Not xType = "" Then myContent.Add("Type=" & xType)
        End If
        If Not xTSpeech Is Nothing Then
            If Not xTSpeech = "" Then myContent.Add("TSpeech=" & xTSpeech)
        End If
        For Each ev As String In Me.TEvents
            myContent.Add("Tevents=" & ev)
        Next
        If Not xArmor Is Nothing Then
            If Not xArmor = "" Then myContent.Add("Armor=" & xArmor)
        End If
        ' Dam is read through its property, so a definition with no damage (both bounds 0) reads
        ' "0" and is left out, and an inverted range is written as its maximum only.
        If Not Dam Is Nothing Then
            If Not Dam = "" And Dam <> "0" Then myContent.Add("Dam=" & Dam)
        End If
        If Not xWeight Is Nothing Then
            If Not xWeight = "" Then myContent.Add("Weight=" & xWeight)
        End If
        If Not xResources Is Nothing Then
            If Not xResources = "" Then myContent.Add("Resources=" & xResources)
        End If
        If Not xSpeed Is Nothing Then
            If Not xSpeed = "" Then myContent.Add("Speed=" & xSpeed)
        End If
        If Not xValeur Is Nothing Then
            If Not xValeur = "" Then myContent.Add("Value=" & xValeur)
        End If
        If Not xSkillmake Is Nothing Then
            If Not xSkillmake = "" Then myContent.Add("Skillmake=" & xSkillmake)
        End If
        If Not xSkill Is Nothing Then
            If Not xSkill = "" Then myContent.Add("Skill=" & xSkill)
        End If
        If Not xFlip Is Nothing Then
            If Not xFlip = "" Then myContent.Add("Flip=" & xFlip)
        End If
        If Not xDye Is Nothing Then
            If Not xDye = "" Then myContent.Add("Dye=" & xDye)
        End If
        If Not xTwohands Is Nothing Then
            ' The test uses the raw field, but the line is written from the normalized property,
            ' so a stored "True" comes out as "Twohands=y".
            If Not xTwohands = "" Then myContent.Add("Twohands=" & TwoHands)
        End If
        If Not xRange Is Nothing Then
            If Not xRange = "" Then myContent.Add("Range=" & xRange)
        End If
        If Not xReplicate Is Nothing Then
            If Not xReplicate = "" Then myContent.Add("Replicate=" & xReplicate)
        End If
        If Not xPile Is Nothing Then
            If Not xPile = "" Then myContent.Add("Pile=" & xPile)
        End If
        If Not xReqStr Is Nothing Then
            If Not xReqStr = "" Then myContent.Add("ReqStr=" & xReqStr)
        End If
        If Not xLayer Is Nothing Then
            If Not xLayer = "" Then myContent.Add("Layer=" & xLayer)
        End If
        If Not xMore1 = "" Then myContent.Add("More1=" & xMore1)
        If Not xMore2 = "" Then myContent.Add("More2=" & xMore2)

        If Not xTdata1 Is Nothing Then
            If Not xTdata1 = "" Then myContent.Add("TData1=" & xTdata1)
        End If
        If Not xTdata2 Is Nothing Then
            If Not xTdata2 = "" Then myContent.Add("TData2=" & xTdata2)
        End If
        If Not xTdata3 Is Nothing Then
            If Not xTdata3 = "" Then myContent.Add("TData3=" & xTdata3)
        End If
        If Not xTdata4 Is Nothing Then
            If Not xTdata4 = "" Then myContent.Add("TData4=" & xTdata4)
        End If
        If Not xDupeItem Is Nothing Then
            If Not xDupeItem = "" Then myContent.Add("DupeItem=" & xDupeItem)
        End If
        If Not xDupelist Is Nothing Then
            If Not xDupelist = "" Then myContent.Add("DupeList=" & xDupelist)
        End If

        For Each attEvent As String In attachedEvents 'events
            myContent.Add("events=" & attEvent.Trim)
        Next

        For Each tg As CTag In Me.Tags 'Tags
            ' Tags with an empty value are left out of the output.
            If Not tg.Value = "" Then myContent.Add("Tag." & tg.Name & "=" & tg.Value)
        Next

        If Not xCategory Is Nothing Then
            If Not xCategory = "" Then
                ' A blank line separates the category block from the fields above it.
                myContent.Add("")
                myContent.Add("Category=" & xCategory)
            End If
        End If
        If Not xSubsection Is Nothing Then
            If Not xSubsection = "" Then myContent.Add("Subsection=" & xSubsection)
        End If
        If Not xDescription Is Nothing Then
            If Not xDescription = "" Then myContent.Add("Description=" & xDescription)
        End If

        For Each ev As CEvent In Events
            myContent.Add("")
            myContent.Add("ON=" & ev.Name) ' name of the events
            For Each str As String In ev.Lines ' Lines of the events
                myContent.Add(str)
            Next
        Next

        'Save the content Of myContent into the return array
        Dim returnArray() As String = New String() {}
        ' Copies the lines into a String array one slot at a time, keeping the order built above.
        For Each str As String In myContent
            ReDim Preserve returnArray(returnArray.Length)
            returnArray(UBound(returnArray)) = str
        Next
        Return returnArray
    End Function

    ''' <summary>
    ''' Compares Type with CompType, ignoring case. Since Type never returns Nothing, the comparison
    ''' branch is the one that runs.
    ''' </summary>
    Public Function IsType(ByVal CompType As String) As Boolean

        If Not Type Is Nothing Then
            If Type.ToLower = LCase(CompType) Then
                IsType = True
            Else
                IsType = False
            End If
        Else
        End If

    End Function
    Public Function IsWearable() As Boolean
        ' An unset type reads as "" and falls to Case Else, so it counts as not wearable.
        Select Case Me.Type.ToLower
            Case "t_throw" : Return True
            Case "t_armor" : Return True
            Case "t_weapon_mace_crook" : Return True
            Case "t_weapon_mace_sharp" : Return True
            Case "t_weapon_sword" : Return True
            Case "t_weapon_fence" : Return True
            Case "t_weapon_axe" : Return True
            Case "t_shield" : Return True
            Case "t_weapon_mace_smith" : Return True
            Case "t_weapon_mace_pick" : Return True
            Case "t_weapon_mace_staff" : Return True
            Case Else : Return False
        End Select
    End Function

    ''' <summary>
    ''' Resolves DispID from ID or BaseID. With ID empty, a numeric or hexadecimal BaseID becomes
    ''' DispID, and any other BaseID is only logged, leaving DispID as it was. A numeric or
    ''' hexadecimal ID becomes DispID directly. Otherwise ID names another definition, and the chain
    ''' is followed below.
    ''' </summary>
    Public Sub InitializeItem()
        If ID = "" Then
            If IsHexaDecimal(BaseID) Or IsDecimal(BaseID) Then
                DispID = CInt(HexaToNumeric(BaseID)) : Exit Sub
            Else
                CLog.Log(ScriptFile, 0, "Le BaseID n'est pas un nombre et aucuns ID de défini (BaseID='" & BaseID & "')")
                Exit Sub
            End If
        End If

        If IsHexaDecimal(ID) Or IsNumeric(ID) Then
            DispID = CInt(HexaToNumeric(ID))
        Else
            Dim sID As String = ID, fItem As CItemDef, nLoop As Int32
            ' Follows the ID chain for at most five hops. At each hop, a numeric BaseID gives the
            ' graphic; otherwise that item's own ID gives it when numeric, or is followed. The cap stops a chain that loops
            ' back on itself from running forever.
            Do Until nLoop >= 5
                ' Each hop looks up the current reference by BaseID or defname. A missing
                ' definition logs the broken link and stops with DispID unchanged.
                fItem = GetItem(sID, ScriptFile.World)
                If fItem Is Nothing Then CLog.Log(ScriptFile, 0, "Erreur, impossible de trouvé le ID de l'item : " & BaseID & " (" & sID & " semble ne pas exister)") : Exit Sub
                If IsNumeric(fItem.BaseID) Or fItem.IsHexaDecimal(fItem.BaseID) Then
                    DispID = CInt(HexaToNumeric(fItem.BaseID)) : Exit Sub
                ElseIf IsNumeric(fItem.ID) Or fItem.IsHexaDecimal(fItem.ID) Then
                    DispID = CInt(HexaToNumeric(fItem.ID)) : Exit Sub
                Else
                    ' Neither value is numeric, so the next hop looks up that item's own ID.
                    sID = fItem.ID
                End If
                nLoop += 1
            Loop
            ' This line is reached only after five hops without a numeric value. The DispID test
            ' keeps a graphic set by an earlier call from being reported.
            If nLoop = 5 And DispID = 0 Then CLog.Log(ScriptFile, 0, "Erreur, impossible de trouvé le ID de l'item : " & BaseID & " -> (" & sID & ")")
        End If
    End Sub

    ''' <summary>
    ''' Finds the first definition, in world list order, whose BaseID, Defname or Defname2 equals
    ''' the query after lower-casing and trimming it. The match is exact, so it depends on those
    ''' values being stored in lower case, as SetProperty does. Returns Nothing when nothing
    ''' matches; a Nothing defid throws at ToLower.
    ''' </summary>
    Public Shared Function GetItem(ByVal defid As String, ByVal cWorld As CWorld) As CItemDef
        defid = defid.ToLower.Trim
        For Each Item As CItemDef In cWorld.Items
            Select Case defid
                Case Item.BaseID : Return Item
                Case Item.Defname : Return Item
                Case Item.Defname2 : Return Item
            End Select
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Collects every item whose type matches typedef, ignoring case, in world list order. Returns
    ''' an empty array, not Nothing, when none match.
    ''' </summary>
    Public Shared Function GetItemsWithType(ByVal typedef As String, ByVal cWorld As CWorld) As CItemDef()
        Dim toReturn As CItemDef() = New CItemDef() {}
        For Each Item As CItemDef In cWorld.Items
            If Item.IsType(typedef) Then
                ReDim Preserve toReturn(toReturn.Length)
                toReturn(UBound(toReturn)) = Item
            End If
        Next
        Return toReturn
    End Function
    ''' <summary>
    ''' Matches on BaseID only. The query is lower-cased but not trimmed, and the first hit or
    ''' Nothing is returned.
    ''' </summary>
    Public Shared Function GetItemWithBaseID(ByVal DefName As String, ByVal cWorld As CWorld) As CItemDef
        DefName = DefName.ToLower
        For Each item As CItemDef In cWorld.Items
            If item.BaseID = DefName Then
                Return item
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Converts each BaseID with cWorld.HexaToNumeric and compares it with the given number. Only
    ''' items whose BaseID is the graphic itself can match; items that get their graphic through ID
    ''' are not found here.
    ''' </summary>
    Public Shared Function GetItemWithDispID(ByVal ID As Integer, ByVal cWorld As CWorld) As CItemDef
        For Each item As CItemDef In cWorld.Items
            If cWorld.HexaToNumeric(item.BaseID) = ID Then
                Return item
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns the definition that carries the graphic number. That is the item itself when its
    ''' BaseID is numeric or hexadecimal, otherwise the item its non-empty ID names (one hop only,
    ''' and possibly Nothing), or Nothing when ID is empty.
    ''' </summary>
    Private Function GetDispID(ByVal Item As CItemDef, ByVal cWorld As CWorld) As CItemDef
        If IsHexaDecimal(Item.BaseID) Then
            Return Item
        ElseIf IsNumeric(Item.BaseID) Then
            Return Item
        Else
            If Not Item.ID Is Nothing Then
                If Not Item.ID = "" Then
                    Return CItemDef.GetItem(Item.ID, cWorld)
                End If
            End If
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Keeps the items that have both a Skillmake and a Resources value. In Visual Basic, comparing
    ''' a string with Nothing treats Nothing as an empty string, so the outer test rejects empty or
    ''' unset values and keeps the Trim calls from running on Nothing. The inner test rejects
    ''' whitespace-only values.
    ''' </summary>
    Public Shared Function GetCraftableItem(ByVal itemlist As ArrayList) As ArrayList
        Dim toReturn As ArrayList = New ArrayList
        For Each ix As CItemDef In itemlist
            If Not ix.Skillmake = Nothing And Not ix.Resources = Nothing Then
                If Not ix.Skillmake.Trim = "" And Not ix.Resources.Trim = "" Then
                    toReturn.Add(ix)
                End If
            End If
        Next
        Return toReturn
    End Function
    ''' <summary>
    ''' Selects items whose BaseID starts with "i_cuir_", ignoring case, and whose type is
    ''' t_leather. Both conditions must hold.
    ''' </summary>
    Public Shared Function GetHidesItem(ByVal itemlist As ArrayList) As ArrayList
        Dim toReturn As ArrayList = New ArrayList
        For Each ix As CItemDef In itemlist
            If Left(ix.BaseID.ToLower, 7) = "i_cuir_" And ix.IsType("t_leather") Then
                toReturn.Add(ix)
            End If
        Next
        Return toReturn
    End Function

    ''' <summary>
    ''' Stays at -1 until a caller assigns a number; SetProperty and Clone do not set it.
    ''' </summary>
    Public Property CategoryID() As Integer
        Get
            Return xCategoryID
        End Get
        Set(ByVal Value As Integer)
            xCategoryID = Value
        End Set
    End Property
    Public Property SubsectionID() As Integer
        Get
            Return xSubsectionID
        End Get
        Set(ByVal Value As Integer)
            xSubsectionID = Value
        End Set
    End Property

End Class
