' Holds one item definition read from a script as mostly raw strings, and writes it back out as
' script lines through GetScript. The Resources and Skillmake texts are parsed on demand into
' arrays that are cached, and their setters clear those caches. InitializeItem must run before
' GetImage, because it fills DispID from ID or BaseID, and GetImage returns Nothing while DispID
' is 0. The shared helpers scan the world's item list in order and return the first match. Option
' Compare Text makes the = and Select Case string comparisons below case-insensitive.
Option Compare Text

Imports System.Drawing

Imports Garvadex.Scripts
Imports Ultima


Namespace Scripts
''' Classe de la définitions des objets
<Serializable()>
Public Class CItemDef : Inherits CObjBase
    Public Event LogEvent(ByVal message As String)

    ''' <summary>
    ''' Event names written out by GetScript as one "events=" line each, trimmed, in list order.
    ''' </summary>
    Public attachedEvents As New ArrayList()

    ''' Variables definissant les dépendances et capacités
	Private xResourcesList() As CItemResource = Nothing
	''' <summary>
	''' Cache for GetSkillMakeList; the Skillmake setter resets it to Nothing.
	''' </summary>
	Private xSkillMakeList() As CSkillMakeValue = Nothing

    Protected xResources As String = ""
    Protected xType As String = ""
    Protected xRange As String
    Protected xReplicate As String
    Protected xReqStr As String
    Protected xMore1 As String = ""
    Protected xMore2 As String = ""
    Protected xFlip As String
    ''' <summary>
    ''' Numeric display ID set by InitializeItem and read by GetImage; it stays 0 when no numeric ID
    ''' can be resolved.
    ''' </summary>
    Public DispID As Int32
    Protected xMaxDam As Int32
    Protected xMinDam As Int32
    Protected xValue As String = ""
    Protected xArmor As String
    Protected xSpeed As String
    Protected xTwohands As String
    Protected xWeight As String = ""
    Protected xSkill As String = ""
    Protected xSkillmake As String = ""
    Protected xDupelist As String = ""


    ''' <summary>
    ''' Every assignment to Component or MultiRegion appends to these lists, so repeated script keys
    ''' accumulate instead of overwriting.
    ''' </summary>
    Private xComponent As New List(Of String)
    Private xMultiRegion As New List(Of String)

    Protected xDupeItem As String = ""

    Protected xTdata1 As String = ""
    Protected xTdata2 As String = ""
    Protected xTdata3 As String = ""
    Protected xPile As String = ""
    Protected xTdata4 As String = ""
    Protected xDye As String = ""
	Protected xLayer As String = ""

    ''' <summary>
    ''' -1 is the starting value of both identifiers until a caller assigns one.
    ''' </summary>
    Private xCategoryID As Integer = -1
    Private xSubsectionID As Integer = -1

	''' Listing des ressources dans l'ordre
	Public Function GetResourcesList(ByVal World As CWorld) As CItemResource()
		' Only Nothing is returned for an empty or blank Resources text; no empty array is ever
		' built for it.
		If xResources.Trim = "" Then Return Nothing
		' The parsed list is cached on first success and kept until Resources is set again,
		' because the setter clears xResourcesList.
		If xResourcesList Is Nothing = False Then Return xResourcesList

		Dim resourceList(-1) As CItemResource

		' Entries are comma-separated and each is "count name", "name count" or a bare name. For
		' example, "3 i_ingot_iron, i_log 2, i_cloth" gives (3, i_ingot_iron), (2, i_log) and (1,
		' i_cloth).
		For Each poslist As String In xResources.Split(",")
			poslist = poslist.Trim
			Dim number As Int32 = 1
			Dim defname As String = ""
			Dim split() As String = poslist.Split(" ")
			If split.Length = 1 Then
				number = 1
				defname = poslist
			Else
				If IsNumeric(split(0)) Then
					number = CInt(split(0))
					defname = split(1)
				ElseIf IsNumeric(split(1)) Then
					number = CInt(split(1))
					defname = split(0)
				Else
					' One malformed entry rejects the whole list. Because the cache is left unset,
					' every later call parses the text again and logs the error again.
					CLog.Log(ScriptFile, 0, "ERROR in GetResourcesList -> '" + poslist + "' ITEMBASEID = " + BaseID)
					Return Nothing
				End If
			End If
			Dim resource As New CItemResource()
			resource.Number = number
			' Item is Nothing when no definition matches the name, but ObjectID still keeps the
			' name as written.
			resource.Item = GetItem(defname, World)
			resource.ObjectID = defname

			ReDim Preserve resourceList(UBound(resourceList) + 1)
			resourceList(UBound(resourceList)) = resource
		Next

		xResourcesList = resourceList
		Return xResourcesList
	End Function

	''' Listing des compétences de fabrication dans l'ordre
	Public Function GetSkillMakeList(ByVal World As CWorld) As CSkillMakeValue()
		If xSkillmake.Trim = "" Then Return Nothing
		If xSkillMakeList Is Nothing = False Then Return xSkillMakeList

		' The array starts empty (upper bound -1) and grows by one slot for each parsed entry.
		Dim makeList(-1) As CSkillMakeValue

		For Each poslist As String In xSkillmake.Split(",")
			poslist = poslist.Trim
			Dim number As Int32
			Dim defname As String = ""
			Dim split() As String = poslist.Split(" ")
			If split.Length = 1 Then
				' A bare skill name with no value gets -1 as its number.
				number = -1
				defname = poslist
			Else
				' A token containing "." counts as a value even if IsNumeric rejects it. Its dots are
				' dropped before Eval whatever the culture, so "80.0" gives 800 tenths.
				If IsNumeric(split(0)) Or InStr(split(0), ".", CompareMethod.Text) Then
					number = Eval(split(0).Replace(".", ""))
					defname = split(1)
				ElseIf IsNumeric(split(1)) Or InStr(split(1), ".", CompareMethod.Text) Then
					number = Eval(split(1).Replace(".", ""))
					defname = split(0)
				Else
					CLog.Log(ScriptFile, 0, "ERROR in GetSkillMakeList -> '" + poslist + "' ITEMBASEID = " + BaseID)
					Return Nothing
				End If
			End If
			Dim resource As New CSkillMakeValue()
			resource.Number = number

			' Every skill is compared against both its Key and its Defname without stopping at the
			' first hit, so the last matching skill wins. Skill stays Nothing when none matches.
			For Each skill As CSkill In World.Skills.Skills
				If skill.Key.ToLower = defname.ToLower Then
					resource.Skill = skill
				ElseIf skill.Defname.ToLower = defname.ToLower Then
					resource.Skill = skill
				End If
			Next

			resource.ObjectID = defname

			ReDim Preserve makeList(UBound(makeList) + 1)
			makeList(UBound(makeList)) = resource
		Next

		xSkillMakeList = makeList
		Return xSkillMakeList
	End Function

	Property Resources() As String
        Get
            Return xResources
        End Get
        Set(ByVal Value As String)
            xResources = Value
            ' Clearing the cache forces the next GetResourcesList call to parse the new text.
            xResourcesList = Nothing
        End Set
    End Property

    Property Type() As String
        Get
            ' Appending "" turns a Nothing field into "", so Type never returns Nothing.
            Return xType & ""
        End Get
        Set(ByVal Value As String)
            xType = Value
        End Set
    End Property

    Property Range() As String
        Get
            Return xRange
        End Get
        Set(ByVal Value As String)
            xRange = Value
        End Set
    End Property

    Property Replicate() As String
        Get
            Return xReplicate
        End Get
        Set(ByVal Value As String)
            xReplicate = Value
        End Set
    End Property

    Property ReqStr() As String
        Get
            Return xReqStr
        End Get
        Set(ByVal Value As String)
            xReqStr = Value
        End Set
    End Property

    Property More1() As String
        Get
            Return xMore1
        End Get
        Set(ByVal Value As String)
            xMore1 = Value
        End Set
    End Property

    Property More2() As String
        Get
            Return xMore2
        End Get
        Set(ByVal Value As String)
            xMore2 = Value
        End Set
    End Property

    Property Flip() As String
        Get
            ' Flip, Armor and Speed report a Nothing field as "", so callers can compare them with
            ' strings directly.
            If xFlip Is Nothing = False Then
                Return xFlip
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            xFlip = Value
        End Set
    End Property

    ''' Retourne l'image de l'item
    ''' Le script doit contenir defname::XXXXXXX ou DISPID=XXXXXXX
	''' Retourne NULL si Ultima.ART non chargé
    Function GetImage(ByVal serv As CServer) As Drawing.Bitmap
        ' Color comes from the base class. It may be a numeric or hexadecimal hue, or a defname
        ' that the server resolves to a value.
        Dim dispID As Int32 = Me.DispID
		Dim hue As String = Me.Color
        Dim huestr As Int32

        If dispID = 0 Then
            Console.WriteLine("ERREUR de traitement d'image de l'item = " & Defname & " (" & Name & ") [DISPID = 0]")
            Return Nothing
        End If

        Dim itemimg As Drawing.Bitmap = Nothing
        Try
            itemimg = Art.GetStatic(dispID)
        Catch ex As Exception
            Console.WriteLine("ERREUR de traitement d'image de l'item = " & Defname & " (" & Name & ") [DISPID = " & Hex(dispID) & "]")
        End Try

		' The hue is resolved before the image is checked for Nothing. A defname that cannot be
		' resolved only logs a message and leaves huestr at 0, so the image is returned
		' uncoloured.
		If hue Is Nothing = False Then
			If hue <> "0" And hue <> "" Then
				If IsNumeric(hue) Or IsHexaDecimal(hue) Then
					huestr = HexaToNumeric(hue)
				Else
					Dim defname As String = hue
					hue = serv.GetDefnameValue(defname)
					If hue <> "" Then
						huestr = HexaToNumeric(hue)
					Else
						Console.WriteLine("ERREUR de DEFNAME -> Incapable de résoudre '" & defname & "'")
					End If
				End If

			End If
		End If

        If itemimg Is Nothing Then
            Console.WriteLine("ERREUR de traitement d'image du ID = " & NumericToHexa(dispID) & " (" & CStr(dispID) & ") [" & Name & "]")
            Return Nothing
        End If

        ' The hue number is decremented before the table lookup, so hue 1 uses entry 0. A hue of 0
        ' or less leaves the bitmap untouched.
        If huestr > 0 Then
            Console.WriteLine("Coloration de " & BaseID & " " & NumericToHexa(huestr))
			Hues.GetHue(huestr - 1).ApplyTo(itemimg, False)
        End If

        Return itemimg
    End Function

    Property Dam() As String
        Get
            ' When the bounds match, or the minimum is above the maximum, only the maximum is
            ' returned. For example, min 5 and max 3 gives "3", while min 2 and max 8 gives "2,8".
            If xMaxDam = xMinDam Or xMinDam > xMaxDam Then
                Return xMaxDam
            Else
                Return xMinDam & "," & xMaxDam
            End If
        End Get
        Set(ByVal Value As String)
            ' "2,8" sets min 2 and max 8, and "5" sets both to 5. A non-numeric part makes CInt
            ' throw, and any text after a second comma is ignored.
            If InStr(Value, ",") <> 0 Then
                Dim values() As String = Split(Value, ",")
                xMinDam = CInt(values(0))
                xMaxDam = CInt(values(1))
            Else
                xMinDam = CInt(Value)
                xMaxDam = CInt(Value)
            End If
        End Set
    End Property


    Property Value() As String
        Get
            Return xValue
        End Get
        Set(ByVal Value As String)
            xValue = Value
        End Set
    End Property

    Property Armor() As String
        Get
            If xArmor Is Nothing = False Then
                Return xArmor
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            xArmor = Value
        End Set
    End Property

    Property Speed() As String
        Get
            If xSpeed Is Nothing = False Then
                Return xSpeed
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            xSpeed = Value
        End Set
    End Property

    Property TwoHands() As String
        Get
            ' Accepted spellings are normalized to "y" or "n" and anything else to "". GetScript
            ' writes this normalized form, so "true" is saved as "Twohands=y".
            If xTwohands Is Nothing Then Return ""
            Select Case xTwohands.ToLower
                Case "true" : Return "y"
                Case "y" : Return "y"
                Case "false" : Return "n"
                Case "n" : Return "n"
                Case "1" : Return "y"
                Case "0" : Return "n"
                Case Else : Return ""
            End Select
        End Get
        Set(ByVal Value As String)
            xTwohands = Value
        End Set
    End Property

    Property Weight() As String
        Get
            Return xWeight
        End Get
        Set(ByVal Value As String)
            xWeight = Value
        End Set
    End Property

    Property Skill() As String
        Get
            Return xSkill
        End Get
        Set(ByVal Value As String)
            xSkill = Value
        End Set
    End Property

    Property Skillmake() As String
        Get
            Return xSkillmake
        End Get
        Set(ByVal Value As String)
            xSkillmake = Value
            ' Resets the parsed skill list so that GetSkillMakeList reads the new text.
            xSkillMakeList = Nothing
        End Set
    End Property

    Property Dupelist() As String
        Get
            Return xDupelist
        End Get
        Set(ByVal Value As String)
            ' Appending "" stores a Nothing value as "".
            xDupelist = Value & ""
        End Set
    End Property

	Property Component() As String
		Get
			' The getter hands the accumulated values to Implode with a newline-plus-key
			' separator, so that a multi-line value can be written under repeated COMPONENT keys.
			Return Implode(vbNewLine & "COMPONENT=", xComponent, "")
		End Get
		Set(ByVal value As String)
			' The setter adds a value rather than replacing the list; no member shown here removes
			' values.
			xComponent.Add(value)
		End Set
	End Property

	Property MultiRegion() As String
		Get
			Return Implode(vbNewLine & "MULTIREGION=", xMultiRegion, "")
		End Get
		Set(ByVal value As String)
			xMultiRegion.Add(value)
		End Set
	End Property


    Property DupeItem() As String
        Get
            Return xDupeItem
        End Get
        Set(ByVal Value As String)
            xDupeItem = Value & ""
        End Set
    End Property

    Property Tdata1() As String
        Get
            Return xTdata1
        End Get
        Set(ByVal Value As String)
            xTdata1 = Value
        End Set
    End Property

    Property Tdata2() As String
        Get
            Return xTdata2
        End Get
        Set(ByVal Value As String)
            xTdata2 = Value
        End Set
    End Property

    Property Tdata3() As String
        Get
            Return xTdata3
        End Get
        Set(ByVal Value As String)
            xTdata3 = Value
        End Set
    End Property

    Property Pile() As String
        Get
            Return xPile
        End Get
        Set(ByVal Value As String)
            xPile = Value
        End Set
    End Property

    Property Tdata4() As String
        Get
            Return xTdata4
        End Get
        Set(ByVal Value As String)
            xTdata4 = Value
        End Set
    End Property

    Property Dye() As String
        Get
            Return xDye
        End Get
        Set(ByVal Value As String)
            xDye = Value
        End Set
    End Property

	Property Layer As String
		Get
			Return xLayer
		End Get
		Set(ByVal Value As String)
			xLayer = Value
		End Set
	End Property


    ''' Retourne un tableau de cette définition
    Public Function GetScript() As String()
        '[ItemDef i_leather]
        '$FUNCTION ON_CREATE
        ' var server,attr,layer,hue;
        ' server=CListStr(arg_str,",",0);
        ' attr=hex(CListStr(arg_str,",",1));
        ' layer=hex(CListStr(arg_str,",",2));
        ' StrCommand("SERVER",server,0);
        ' StrCommand("TWODOORS",attr,0);
        ' hue=CListStr(arg_str,",",3);
        ' if (hue.length()>0)
        '  StrCommand("HUE",hex(hue),0);
        ' endif
        '$ENDFUNCTION
        'ID=3500		//i_leather_2square
        'More1=700411



        Dim lines As New List(Of String)
        ' The keys are written in a fixed order: identity keys first, then stats, then events and
        ' tags, then category data, and finally the ON= trigger blocks. Empty fields are skipped.
        lines.Add("[ItemDef " + BaseID + "]")

        If Name Is Nothing = False Then
            If Name <> "" Then
				lines.Add("Name=" + Name)
			End If
        End If
        If Defname Is Nothing = False Then
            If Defname <> "" Then
				lines.Add("Defname=" + Defname)
			End If
        End If
        If Defname2 Is Nothing = False Then
            If Defname2 <> "" Then
				lines.Add("Defname2=" + Defname2)
			End If
        End If
        If ID <> "" Then
            lines.Add("ID=" + ID)
        End If
        If xType Is Nothing = False Then
            If xType <> "" Then
				lines.Add("Type=" + xType)
			End If
        End If

        If TSpeech.Count > 0 Then
            For Each line As String In TSpeech
                lines.Add("TSpeech=" + line)
            Next
        End If

        For Each line As String In TEvents
            lines.Add("Tevents=" + line)
        Next


        If xArmor Is Nothing = False Then
            If xArmor <> "" Then
				lines.Add("Armor=" + xArmor)
			End If
        End If

        ' Dam is read through its property, so the min and max are formatted as "min,max" or a
        ' single value, and a zero damage value is left out.
        If Dam Is Nothing = False Then
            If Dam <> "" And Dam <> "0" Then
				lines.Add("Dam=" + Dam)
			End If
        End If
        If xWeight Is Nothing = False Then
            If xWeight <> "" Then
				lines.Add("Weight=" + xWeight)
			End If
        End If
        If xResources Is Nothing = False Then
            If xResources <> "" Then
				lines.Add("Resources=" + xResources)
			End If
        End If
        If xSpeed Is Nothing = False Then
            If xSpeed <> "" Then
				lines.Add("Speed=" + xSpeed)
			End If
        End If
        If xValue Is Nothing = False Then
            If xValue <> "" Then
				lines.Add("Value=" + xValue)
			End If
        End If
        If xSkillmake Is Nothing = False Then
            If xSkillmake <> "" Then
				lines.Add("Skillmake=" + xSkillmake)
			End If
        End If
        If xSkill Is Nothing = False Then
            If xSkill <> "" Then
				lines.Add("Skill=" + xSkill)
			End If
        End If
		If xFlip Is Nothing = False Then
			If xFlip <> "" Then
				lines.Add("Flip=" + xFlip)
			End If
		End If
		If xDye Is Nothing = False Then
            If xDye <> "" Then
				lines.Add("Dye=" + xDye)
			End If
        End If
        If xTwohands Is Nothing = False Then
            If xTwohands <> "" Then
				lines.Add("Twohands=" + TwoHands)
			End If
        End If
        If xRange Is Nothing = False Then
            If xRange <> "" Then
				lines.Add("Range=" + xRange)
			End If
        End If
        If xReplicate Is Nothing = False Then
            If xReplicate <> "" Then
				lines.Add("Replicate=" + xReplicate)
			End If
        End If
        If xPile Is Nothing = False Then
            If xPile <> "" Then
				lines.Add("Pile=" + xPile)
			End If
		End If
		If xReqStr Is Nothing = False Then
			If xReqStr <> "" Then
				lines.Add("ReqStr=" + xReqStr)
			End If
        End If
		If xLayer Is Nothing = False Then
			If xLayer <> "" Then
				lines.Add("Layer=" + xLayer)
			End If
		End If
		' More1 and More2 start as "" and are compared directly, with no Nothing check.
		If xMore1 <> "" Then
            lines.Add("More1=" + xMore1)
        End If
        If xMore2 <> "" Then
            lines.Add("More2=" + xMore2)
        End If
        If xTdata1 Is Nothing = False Then
            If xTdata1 <> "" Then
				lines.Add("TData1=" + xTdata1)
			End If
		End If
		If xTdata2 Is Nothing = False Then
			If xTdata2 <> "" Then
				lines.Add("TData2=" + xTdata2)
			End If
		End If
		If xTdata3 Is Nothing = False Then
			If xTdata3 <> "" Then
				lines.Add("TData3=" + xTdata3)
			End If
		End If
		If xTdata4 Is Nothing = False Then
			If xTdata4 <> "" Then
				lines.Add("TData4=" + xTdata4)
			End If
        End If
        If xDupeItem Is Nothing = False Then
            If xDupeItem <> "" Then
				lines.Add("DupeItem=" + xDupeItem)
			End If
        End If
        If xDupelist Is Nothing = False Then
            If xDupelist <> "" Then
				lines.Add("DupeList=" + xDupelist)
			End If
		End If

		'EVENTS
		For Each eventname As String In attachedEvents
			lines.Add("events=" + eventname.Trim)
		Next

		' A tag with an empty value is not written out.
		For Each tag As CTag In Tags
			If tag.Value <> "" Then
				lines.Add("Tag." & tag.Name & "=" & tag.Value)
			End If
		Next

		If xCategory Is Nothing = False Then
			If xCategory <> "" Then
				' A blank line separates the category block from the preceding keys.
				lines.Add("")
				lines.Add("Category=" + xCategory)
			End If
		End If


		If xSubsection Is Nothing = False Then
			If xSubsection <> "" Then
				lines.Add("Subsection=" + xSubsection)
			End If
		End If


		If xDescription Is Nothing = False Then
			If xDescription <> "" Then
				lines.Add("Description=" + xDescription)
			End If
		End If


		' Each trigger becomes a blank line, an "ON=" header, and then its script lines copied
		' verbatim.
		For Each tev As CEvent In Events
            lines.Add("")
            lines.Add("ON=" + tev.Name)
            For Each linescripts As String In tev.Lines
                lines.Add(linescripts)
            Next
        Next

        ' The list is copied into a plain array one slot at a time, which keeps the String()
        ' return type.
        Dim finals(-1) As String
		With lines
			For Each fn As String In lines
				ReDim Preserve finals(UBound(finals) + 1)
				finals(UBound(finals)) = fn
			Next
		End With
		Return finals
    End Function

    ''' Permet de verifier le type de l'objet
    '''		<exemple>
    '''		  IsType("t_weapon_axe")
    ''' </exemple>
    Function IsType(ByVal CompType As String) As Boolean
        ' Type never returns Nothing, so the comparison always runs. Under Option Compare Text it
        ' ignores case even without ToLower.
        If Type Is Nothing = False Then
            If Type.ToLower = LCase(CompType) Then
                Return True
            Else
                Return False
            End If
        End If
    End Function


    ''' Indique si l'item peut être craftable avec du fer
    Public ReadOnly Property CanBeCraftedWithOre() As Boolean
	Get
        If IsArmor = False AndAlso IsWeapon = False Then Return False
        ' Only armour or weapons whose Resources text contains "ingot_fer" or "ingot_iron"
        ' qualify. They must also have a non-empty Skillmake and a "Rare" tag that converts to 0.
        If Resources.ToLower.IndexOf("ingot_fer") >= 0 OrElse Resources.ToLower.IndexOf("ingot_iron") >= 0 Then
            If Skillmake <> "" AndAlso CInt(Tag0("Rare")) = 0 Then
                Return True
            End If
        End If

        Return False
    End Get
	End Property


	''' Indique, à partir du TYPE, si l'item est une arme
	Public ReadOnly Property IsWeapon() As Boolean
	Get
		' Membership is decided by the lowercased Type alone; any type not listed here, including
		' other t_weapon_ prefixes, returns False.
		Select Case Type.ToLower
			Case "t_weapon_mace_crook"
				Return True
			Case "t_weapon_mace_sharp"
				Return True
			Case "t_weapon_sword"
				Return True
			Case "t_weapon_fence"
				Return True
			Case "t_weapon_axe"
				Return True
			Case "t_weapon_mace_smith"
				Return True
			Case "t_weapon_mace_pick"
				Return True
			Case "t_weapon_mace_staff"
				Return True
			Case "t_throw"
				Return True
			Case "t_weapon_xbow"
				Return True
			Case "t_weapon_bow"
				Return True
		End Select

		Return False
	End Get
	End Property

	''' Indique si l'item est une armure
	Public ReadOnly Property IsArmor() As Boolean
	Get
		Select Case Type.ToLower
			Case "t_armor"
				Return True
			Case "t_shield"
				Return True
		End Select

		Return False
	End Get
	End Property

	''' Indique si l'item est qui se porte
	Public ReadOnly Property IsWearable() As Boolean
	Get
		' An item counts as wearable exactly when it is armour or a weapon.
		If IsArmor = False AndAlso IsWeapon = False Then Return False
		Return True
	End Get
	End Property


    ''' Validation du ID du DISPID et autre
    Public Sub InitializeItem(ByVal World As CWorld)
        ' With no ID, the BaseID itself must be a number to give the display ID. Otherwise DispID
        ' is left unchanged and an error is logged.
        If ID = "" Then
            If IsHexaDecimal(BaseID) OrElse IsDecimal(BaseID) Then
                DispID = HexaToNumeric(BaseID)
            Else
                CLog.Log(ScriptFile, 0, "Le BaseID n'est pas un nombre et aucuns ID de défini (BaseID='" + BaseID + "')")
            End If
        Else
            If IsHexaDecimal(ID) OrElse IsNumeric(ID) Then
                DispID = HexaToNumeric(ID)
            Else
                ' A named ID is followed through other definitions' IDs until one has a numeric
                ' BaseID or ID. The chain stops after 10 hops so that a cycle cannot loop forever.
                Dim retID As String = ID
                Dim i As Integer = 0
                Dim citem As CItemDef
                ' Trace: ID "i_a" finds i_a, whose BaseID is not numeric and whose ID is "i_b".
                ' The next pass finds i_b, whose BaseID "0eed" is numeric, and DispID is taken
                ' from it. A name that no definition matches stops the chain with a log message.
                Do
                    citem = GetItem(retID, World)
                    If citem Is Nothing Then
                        CLog.Log(ScriptFile, 0, "Erreur, impossible de trouvé le ID de l'item : " + BaseID + " (" + retID + " semble ne pas exister)")
                        Return
                    End If
                    If IsHexaDecimal(citem.BaseID) OrElse IsNumeric(citem.BaseID) Then
                        DispID = HexaToNumeric(citem.BaseID)
                        Return
                    End If
                    retID = citem.ID
                    i += 1
                Loop Until IsHexaDecimal(retID) OrElse IsNumeric(retID) OrElse i >= 10
                If IsHexaDecimal(retID) OrElse IsNumeric(retID) Then
                    DispID = HexaToNumeric(retID)
                    Return
                End If
                ' DispID is never reset here. A value set by an earlier call therefore survives a
                ' failed chain and suppresses this log message.
                If DispID = 0 Then
                    CLog.Log(ScriptFile, 0, "Erreur, impossible de trouvé le ID de l'item : " + BaseID + " -> (" + retID + ")")
                End If
            End If
        End If
    End Sub

    ''' Retourne la definition d'un personnage en fonction de son defname
    '''	 <exemple>
    '''	   GetItem("i_candle_lit")
    '''	 </exemple>
    Shared Function GetItem(ByVal defid As String, ByVal cWorld As CWorld) As CItemDef
        ' Within each item, BaseID is tried before Defname and then Defname2. The first item in
        ' world order with any match is returned, and matching ignores case.
        For Each item As CItemDef In cWorld.Items
            Select Case defid
                Case item.BaseID
                    Return item
                Case item.Defname
                    Return item
                Case item.Defname2
                    Return item
            End Select
        Next

        Return Nothing
    End Function

    ''' Permet de retourner tous les items qui possède le TYPE demandé
    '''  <exemple>
    '''    GetItemsWithType("t_container")
    '''  </exemple>
    Shared Function GetItemsWithType(ByVal typedef As String, ByVal cWorld As CWorld) As CItemDef()
        Dim returndefs(-1) As CItemDef
        For Each Item As CItemDef In cWorld.Items
            If Item.IsType(typedef) Then
                ReDim Preserve returndefs(UBound(returndefs) + 1)
                returndefs(UBound(returndefs)) = Item
            End If
        Next
        Return returndefs
    End Function


    ''' Retourne le def demandé par son defname (et non pas le defname2 ou defname1)
    '''	 <exemple>
    '''	   GetItemWithBaseID("i_leather")
    '''	 </exemple>
    Shared Function GetItemWithBaseID(ByVal DefName As String, ByVal cWorld As CWorld) As CItemDef
        ' Lowercasing is redundant for the match itself, since Option Compare Text already makes =
        ' ignore case.
        DefName = DefName.ToLower
        For Each Item As CItemDef In cWorld.Items
            If Item.BaseID = DefName Then Return Item
        Next
        Return Nothing
    End Function

    ''' Retourne l'item demandé par son DISPID
    '''	 <exemple>
    '''	   GetItemWithDispID(&H1450)
    '''	 </exemple>
    Shared Function GetItemWithDispID(ByVal ID As Int32, ByVal cWorld As CWorld) As CItemDef
        For Each Item As CItemDef In cWorld.Items
            ' The match is on the BaseID parsed as a number, not on the DispID field. An item
            ' whose display ID comes from a named ID is therefore found only if its BaseID parses
            ' to the same number.
            If HexaToNumeric(Item.BaseID) = ID Then
                Return Item
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the item itself when its BaseID is numeric. Otherwise it follows its ID for one hop
    ''' only and returns that definition, or Nothing when there is no ID.
    ''' </summary>
    Private Function GetDispID(ByVal Item As CItemDef, ByVal cWorld As CWorld) As CItemDef
        If IsHexaDecimal(Item.BaseID) Then Return Item
        If IsNumeric(Item.BaseID) Then Return Item
        If Item.ID Is Nothing = False Then
            If Item.ID <> "" Then
                Return GetItem(Item.ID, cWorld)
            End If
        End If

        Return Nothing
    End Function


    ''' Retourne la liste des items craftables
    Shared Function GetCraftableItem(ByVal itemlist As ArrayList) As ArrayList
        Dim cloth As New ArrayList
        For Each item As CItemDef In itemlist
            ' Comparing a string with Nothing treats Nothing as "", so this first test already
            ' rejects empty texts. The Trim test then also rejects whitespace-only texts.
            If item.Skillmake <> Nothing And item.Resources <> Nothing Then
                If item.Skillmake.Trim <> "" And item.Resources.Trim <> "" Then
                    cloth.Add(item)
                End If
            End If
        Next
        Return cloth
    End Function

    ''' Retourne une liste de peaux
    Shared Function GetHidesItem(ByVal itemlist As List(Of CItemDef)) As ArrayList
        Dim cloth As New ArrayList
        For Each item As CItemDef In itemlist
            ' Both tests must pass: a BaseID starting with "i_cuir_" (case ignored) and a Type of
            ' t_leather.
            If Left(item.BaseID.ToLower, 7) = "i_cuir_" = True And item.IsType("t_leather") = True Then
                cloth.Add(item)
            End If
        Next
        Return cloth
    End Function

	Public Property CategoryID As Integer
		Get
			Return xCategoryID
		End Get
		Set(ByVal value As Integer)
			xCategoryID = value
		End Set
	End Property

	Public Property SubsectionID As Integer
		Get
			Return xSubsectionID
		End Get
		Set(ByVal value As Integer)
			xSubsectionID = value
		End Set
	End Property

End Class
End Namespace
