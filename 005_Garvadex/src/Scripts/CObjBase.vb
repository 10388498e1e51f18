' Holds the shared state of a script object: names and IDs, a list of tags, named events whose
' bodies are lists of text lines, and several string-list properties. r_WriteVal takes one script
' line and routes "TAG." or "tag0" keys to SetTagValue and every other key to SetProperty, which
' finds a public property by name through reflection and reports errors through CLog with
' ScriptFile. Color and GetOverridesProperty read their values from the lines of an "@create"
' event, and the Color setter writes back into those lines. Because of Option Compare Text, every
' `=` and `Left` string test in this file ignores case.
Option Compare Text

Imports System.Xml.Serialization


Namespace Scripts

	<Serializable()> _
	Public MustInherit Class CObjBase
		Implements ICloneable

		''' <summary>
		''' Event names are matched without regard to case, and a lookup returns the first event
		''' that matches.
		''' </summary>
		Public Events As New List(Of CEvent)
		Public Tags As New List(Of CTag)


		Private xTEvents As New List(Of String)
		Private xDefname As String = "" 'for common (non custom) objects
		Private xDefname2 As String = "" 'for objects
		Private xBaseID As String 'base script section defname
		Public xName As String = "" 'name visible to ingame players
		Protected xID As String = ""
		''' <summary>
		''' Not written to XML, so the file must be assigned again after deserializing; SetProperty
		''' and GetProperty pass it to CLog for their messages.
		''' </summary>
		<XmlIgnore()> Public ScriptFile As CScriptFile

		Public Property TEvents() As List(Of String)
			Get
				Return xTEvents
			End Get
			Set(ByVal value As List(Of String))
				xTEvents = value
			End Set
		End Property
		Public Property Defname() As String
			Get
				Return xDefname
			End Get
			Set(ByVal value As String)
				xDefname = value
			End Set
		End Property
		Public Property Defname2() As String
			Get
				Return xDefname2
			End Get
			Set(ByVal value As String)
				xDefname2 = value
			End Set
		End Property
		Public Property BaseID() As String
			Get
				Return xBaseID
			End Get
			Set(ByVal value As String)
				xBaseID = value
			End Set
		End Property
		Public Property Name() As String
			Get
				Return xName
			End Get
			Set(ByVal value As String)
				xName = value
			End Set
		End Property
		Public Property ID() As String
			Get
				Return xID
			End Get
			Set(ByVal value As String)
				xID = value
			End Set
		End Property

		Public ReadOnly Property TagCount() As Integer
			Get
				Return Tags.Count
			End Get
		End Property

		''' <summary>
		''' Default indexer, so obj(0) is Tags(0); an index outside 0 to TagCount - 1 throws, as
		''' List does.
		''' </summary>
		Default Public ReadOnly Property TagAt(ByVal number As Integer) As CTag
			Get
				Return Tags(number)
			End Get
		End Property

		Public Function IsEventDefined(ByVal EventName As String) As Boolean
			EventName = EventName.ToLower
			For Each e As CEvent In Events
				If (e.Name.ToLower() = EventName) Then
					Return True
				End If
			Next
			Return False
		End Function
		Public Function GetEvent(ByVal EventName As String) As CEvent
			EventName = EventName.ToLower
			For Each e As CEvent In Events
				If (LCase(e.Name) = EventName) Then
					Return e
				End If
			Next
			Return Nothing
		End Function

		Private xTSpeech As New List(Of String)
		Public Property TSpeech() As List(Of String)
			Get
				Return xTSpeech
			End Get
			Set(ByVal value As List(Of String))
				xTSpeech = value
			End Set
		End Property

		Private xColor As String = Nothing
		Public Property Color() As String
			Get
				' Nothing means the value has not been looked up yet. Once the scan runs, the
				' result is cached, even when it is "", so later lines added to @create are not
				' read again.
				If xColor Is Nothing Then
					For Each e As CEvent In Events
						If e.Name.ToLower.Trim = "@create" Then
							For Each s As String In e.Lines
								' Checks only the first five characters after trimming, so a line
								' such as "colorx=1" also matches.
								If Left(s.ToLower.Trim, 5) = "color" Then
									xColor = GetValueAfter("color", s)
									Return xColor
								End If

							Next
						End If
					Next
					xColor = ""
					Return ""
				End If
				Return xColor
			End Get
			Set(ByVal value As String)
				xColor = value
				If IsEventDefined("@Create") Then
					For Each e As CEvent In Events
						If e.Name.ToLower.Trim = "@create" Then
							Dim Found As Boolean = False
							Dim index As Integer
							Dim i As Integer

							' Any line containing "color" anywhere counts as a match, and index
							' keeps the last such line, so that line is the one overwritten.
							For Each line As String In e.Lines
								If InStr(line.ToLower, "color") <> 0 Then
									Found = True
									index = i
								End If
								i += 1
							Next
							If Not Found Then
								e.Lines.Add("  Color=" & value)
							Else
								e.Lines(index) = "  Color=" & value
							End If

						End If
					Next
				Else
					Dim ev As New CEvent
					ev.Name = "@Create"
					ev.Lines.Add("  Color=" & value)
					Events.Add(ev)
				End If
			End Set
		End Property
		''' <summary>
		''' Compares only the leading run of letters and digits. For example, "Scale=2" gives
		''' "scale", which matches "SCALE", while "Scale2=1" gives "scale2", which does not.
		''' </summary>
		Private Function IsProperty(ByVal line As String, ByVal propertyname As String) As Boolean
			line = line.Trim.ToLower
			propertyname = propertyname.ToLower
			Dim s As String = ""
			For Each c As Char In line
				If Char.IsLetterOrDigit(c) Then
					s &= c
				Else
					Exit For
				End If
			Next
			If s = propertyname Then Return True
			Return False
		End Function

		Public ReadOnly Property GetOverridesProperty(ByVal propertyname As String) As String 'Get scale etc
			Get
				For Each e As CEvent In Events
					If e.Name.ToLower.Trim = "@create" Then
						For Each s As String In e.Lines
							If IsProperty(s, propertyname) Then
								' Appending "" turns a Nothing result into "" before Trim is
								' called.
								Return (GetValueAfter(propertyname, s) & "").Trim
							End If
						Next
					End If
				Next
				Return ""
			End Get
		End Property


		''' <summary>
		''' Updates the first tag whose name matches regardless of case. Setting "" on an existing
		''' tag removes it, but a tag that is not found is added even when Value is "".
		''' </summary>
		Public Sub SetTagValue(ByVal TagName As String, ByVal Value As String)
			Dim lowerName As String = TagName.ToLower
			Dim Found As Boolean = False
			Dim index As Integer
			Dim i As Integer = 0
			For Each t As CTag In Tags
				If t.Name.ToLower = lowerName Then
					t.Value = Value
					Found = True
					index = i
					Exit For
				End If
				i += 1
			Next
			If Not Found Then
				Dim tag As New CTag
				tag.Name = TagName
				tag.Value = Value
				Tags.Add(tag)
			Else
				If Value = "" Then
					Tags.RemoveAt(index)
				End If
			End If
		End Sub
		Public Function Tag0(ByVal TagName As String) As String
			' With Option Strict off, 0 becomes the string "0". Like Tag, the last matching tag
			' wins, and a blank or missing value gives "0".
			Dim tmp As String = 0
			TagName = TagName.ToLower
			For Each t As CTag In Tags
				If t.Name.ToLower = TagName Then
					tmp = t.Value
				End If
			Next
			If tmp.Trim = "" Then Return 0
			Return tmp
		End Function
		Public Function Tag(ByVal TagName As String) As String
			Dim tmp As String = ""
			TagName = TagName.ToLower
			For Each t As CTag In Tags
				If t.Name.ToLower = TagName Then
					tmp = t.Value
				End If
			Next
			Return tmp
		End Function


		''' <summary>
		''' Looks the name up without regard to case. A List(Of String) property collects values, so
		''' repeated script lines add entries and an exact duplicate is logged instead of added. Any
		''' other property is assigned the raw string.
		''' </summary>
		Public Overridable Sub SetProperty(ByVal propertyName As String, ByVal propertyValue As String, ByVal line As Integer)

			Dim type As Type = Me.GetType()
			Dim info As System.Reflection.PropertyInfo = _
			   type.GetProperty(propertyName, _
				  System.Reflection.BindingFlags.Instance _
				  Or System.Reflection.BindingFlags.Public _
				  Or System.Reflection.BindingFlags.IgnoreCase)
			If info Is Nothing Then
				CLog.Log(ScriptFile, line, "unknown property '" & propertyName & "' for type " & type.ToString())
			Else


				If info.PropertyType Is GetType(List(Of String)) Then
					Dim l As List(Of String) = CType(info.GetValue(Me, Nothing), List(Of String))
					If l.Contains(propertyValue) Then
						CLog.Log(ScriptFile, line, propertyName & " '" & propertyValue & "' is already defined in " & type.ToString)
					Else
						l.Add(propertyValue)
					End If
				Else
					info.SetValue(Me, propertyValue, Nothing)
				End If

			End If
		End Sub
		Public Overridable Function GetProperty(ByVal propertyName As String, ByVal Line As Integer) As String
			Dim type As Type = Me.GetType()
			Dim info As System.Reflection.PropertyInfo = _
			   type.GetProperty(propertyName, _
				  System.Reflection.BindingFlags.Instance _
				  Or System.Reflection.BindingFlags.Public _
				  Or System.Reflection.BindingFlags.IgnoreCase)
			If info Is Nothing Then
				CLog.Log(ScriptFile, Line, "unknown property '" & propertyName & "' for type " & Me.GetType.ToString())
			Else
				' Implicit conversion to String. A list property would not convert to text here.
				Return info.GetValue(Me, Nothing)
			End If
			Return ""
		End Function

		''' <summary>
		''' Splits a script line into a key and a value. The key is letters, digits and dots up to
		''' the first space, tab or '='. For example "TAG.Owner = 5" gives key "TAG.Owner" and value "5".
		''' </summary>
		Public Sub r_WriteVal(ByVal line As String, ByVal linenumber As Integer)

			Dim IsTag As Boolean = True
			Dim DefVal As String = "", Arguments As String = ""
			line = line.Trim
			Dim characters As Char() = CType(line, Char())
			For Each c As Char In characters
				If (Char.IsLetter(c) OrElse Char.IsNumber(c) OrElse c = ".") AndAlso IsTag Then
					DefVal &= c.ToString 'add to this command
				Else
					' The first space, tab or '=' ends the key. Any other character met while
					' still in the key is dropped.
					If (c = " " OrElse c = ControlChars.Tab OrElse c = "=") And IsTag Then
						IsTag = False 'ignore type
					Else
						If Not IsTag Then
							Dim tmp As String = Arguments & c.ToString
							' Leading '=', tabs and spaces after the key are skipped. Once one
							' real character is kept, every later character, including '=', is
							' appended.
							tmp = tmp.Replace("=", "")
							tmp = tmp.Replace(vbTab, "")
							tmp = tmp.Trim()
							If tmp <> "" Then
								Arguments &= c.ToString 'add to arguments
							End If

						End If
					End If
				End If
			Next

			If Left(DefVal.ToLower, 4) = "tag." OrElse Left(DefVal.ToLower, 4) = "tag0" Then
				' Gives "Owner" for "TAG.Owner". For a "tag0.X" key it gives "X", so both
				' spellings write the same tag.
				Dim tmp As String() = DefVal.Split("."c)
				SetTagValue(tmp(1), Arguments)
			Else
				' Double quotes are removed only for properties. Tag values keep them.
				SetProperty(DefVal, Arguments.Replace("""", ""), linenumber)
			End If

		End Sub

		Protected xCategory As String = ""
		Public Property Category() As String
			Get
				' Appending "" returns "" when the field is Nothing.
				Return xCategory & ""
			End Get
			Set(ByVal value As String)
				xCategory = value
			End Set
		End Property

		'subcat
		Protected xSubsection As String = ""
		Public Property Subsection() As String
			Get
				Return xSubsection & ""
			End Get
			Set(ByVal value As String)
				xSubsection = value
			End Set
		End Property

		'desc
		Protected xDescription As String
		Public Property Description() As String
			Get
				Return xDescription & ""
			End Get
			Set(ByVal value As String)
				xDescription = value
			End Set
		End Property


		Public Function GetTopDefname() As String
			' An object without its own defname is identified by its base script section.
			If Defname = "" Then Return BaseID
			Return Defname
		End Function


		''' <summary>
		''' MemberwiseClone leaves the copy pointing at this object's lists. Each readable and
		''' writable List(Of String) property, the tags and the events get their own copies below.
		''' </summary>
		Public Overridable Function Clone() As Object Implements System.ICloneable.Clone

			Dim tmp As CObjBase
			tmp = MemberwiseClone()

			'Clone the list
			Dim infos As System.Reflection.PropertyInfo() = Me.GetType().GetProperties()
			Dim info As System.Reflection.PropertyInfo
			For Each info In infos
				If info.CanRead AndAlso info.CanWrite Then
					If info.PropertyType Is GetType(List(Of String)) Then
						Dim baselst As List(Of String) = DirectCast(info.GetValue(Me, Nothing), List(Of String))
						info.SetValue(tmp, baselst.Clone(), Nothing)
					End If
				End If
			Next

			'Tags
			tmp.Tags = Tags.Clone()
			For Each t As CTag In Tags
				tmp.SetTagValue(t.Name, t.Value)
			Next
			' Each event is rebuilt with only its Name and a new list of Lines, so editing the
			' copy's event lines leaves the original unchanged.
			tmp.Events = Events.Select(Function(e) New CEvent With {.Name = e.Name, .Lines = New List(Of String)(e.Lines)}).ToList
			Return tmp

		End Function
	End Class
End Namespace
