' Represents a character class definition read from a script, where SetProperty fills stats and
' splits the defname into race, class name and level. Race, ClassName and Level are read-only and
' change only through the defname key.
Namespace Scripts

	Public Class CSkillClass
		Inherits CObjBase

		Private xInt As Short
		Private xStr As Short
		Private xDex As Short
		Private xSkillSum As Integer
		Private xStatSum As Short
		Public Sub New(ByVal scp As CScriptFile)
			MyBase.New()
			ScriptFile = scp
		End Sub

		Public Property Int() As Short
			Get
				Return xInt
			End Get
			Set(ByVal Value As Short)
				xInt = Value
			End Set
		End Property

		Public Property Str() As Short
			Get
				Return xStr
			End Get
			Set(ByVal Value As Short)
				xStr = Value
			End Set
		End Property

		Public Property Dex() As Short
			Get
				Return xDex
			End Get
			Set(ByVal Value As Short)
				xDex = Value
			End Set
		End Property

		Public Property SkillSum() As Integer
			Get
				Return xSkillSum
			End Get
			Set(ByVal Value As Integer)
				xSkillSum = Value
			End Set
		End Property

		Public Property StatSum() As Short
			Get
				Return xStatSum
			End Get
			Set(ByVal Value As Short)
				xStatSum = Value
			End Set
		End Property

		Private xRace As String = ""
		Public ReadOnly Property Race() As String
			Get
				Return xRace
			End Get
		End Property

		Private xClassName As String = ""
		Public ReadOnly Property ClassName() As String
			Get
				Return xClassName
			End Get
		End Property

		Private xLevel As Byte = 0
		Public ReadOnly Property Level() As Byte
			Get
				Return xLevel
			End Get
		End Property

		Public Overrides Sub SetProperty(ByVal propertyName As String, ByVal propertyValue As String, ByVal line As Integer)
			Select Case propertyName.ToLower.Trim
				Case "defname"
					Defname = propertyValue.ToLower
					' Splitting the trimmed original lets Race and ClassName keep their case while
					' Defname is stored lower-cased. Example: "A_B_3" gives race "A", class "B",
					' level 3; "B_3" gives class "B", level 3; anything else clears all three.
					Dim parts As String() = propertyValue.Trim.Split("_"c)
					If parts.Length = 3 Then
						xRace = parts(0)
						xClassName = parts(1)
						' Conversion to Byte throws unless the part is a number from 0 to 255.
						xLevel = CType(parts(2), Byte)
					ElseIf parts.Length = 2 AndAlso IsNumeric(parts(1)) Then
						xClassName = parts(0)
						xLevel = CType(parts(1), Byte)
						xRace = ""
					Else
						' Nothing assigned to a Byte is 0.
						xLevel = Nothing
						xRace = ""
						xClassName = ""
					End If

				Case "name" : Name = propertyValue
				' Dots are removed before conversion, so "1.000" becomes 1000; the Integer result
				' must still fit in a Short.
				Case "statsum" : xStatSum = CType(propertyValue.Replace(".", ""), Integer)
				Case "skillsum" : xSkillSum = CType(propertyValue.Replace(".", ""), Integer)
				Case "str" : xStr = CType(propertyValue, Short)
				Case "dex" : xDex = CType(propertyValue, Short)
				Case "int" : xInt = CType(propertyValue, Short)
			End Select
		End Sub

	End Class

End Namespace
