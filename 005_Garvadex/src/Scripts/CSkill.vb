' Holds one skill definition as plain text fields, each a get/set property over a private backing
' string; nothing is parsed or validated here. CSkillList looks skills up by Key or by numeric
' BaseID, and CSkillMakeValue shows Title as a skill's display name. Option Compare Text makes
' string comparisons written in this file case-insensitive.
Option Compare Text

Namespace Scripts
	Public Class CSkill
		Inherits CObjBase

#Region " Properties "
		''' <summary>
		''' CSkillList.GetSkill matches this by lower-casing both sides, so its stored case does not
		''' matter there.
		''' </summary>
		Public Property Key() As String
			Get
				Return xKey
			End Get
			Set(ByVal Value As String)
				xKey = Value
			End Set
		End Property

		''' <summary>
		''' CSkillMakeValue.GetName returns this after Unicode compatibility normalization (FormKC).
		''' </summary>
		Public Property Title() As String
			Get
				Return xTitle
			End Get
			Set(ByVal Value As String)
				xTitle = Value
			End Set
		End Property

		''' <summary>
		''' Kept as the raw script text; any numeric reading is left to the code that uses it.
		''' </summary>
		Public Property Delay() As String
			Get
				Return xDelay
			End Get
			Set(ByVal Value As String)
				xDelay = Value
			End Set
		End Property

		Public Property Flags() As String
			Get
				Return xFlags
			End Get
			Set(ByVal Value As String)
				xFlags = Value
			End Set
		End Property

		Public Property Effect() As String
			Get
				Return xEffect
			End Get
			Set(ByVal Value As String)
				xEffect = Value
			End Set
		End Property

		Public Property AdvRate() As String
			Get
				Return xAdvRate
			End Get
			Set(ByVal Value As String)
				xAdvRate = Value
			End Set
		End Property

		Public Property Values() As String
			Get
				Return xValues
			End Get
			Set(ByVal Value As String)
				xValues = Value
			End Set
		End Property

		Public Property BonusStats() As String
			Get
				Return xBonusStats
			End Get
			Set(ByVal Value As String)
				xBonusStats = Value
			End Set
		End Property

		Public Property BonusStr() As String
			Get
				Return xBonusStr
			End Get
			Set(ByVal Value As String)
				xBonusStr = Value
			End Set
		End Property

		Public Property BonusDex() As String
			Get
				Return xBonusDex
			End Get
			Set(ByVal Value As String)
				xBonusDex = Value
			End Set
		End Property

		Public Property BonusInt() As String
			Get
				Return xBonusInt
			End Get
			Set(ByVal Value As String)
				xBonusInt = Value
			End Set
		End Property

		Public Property StatStr() As String
			Get
				Return xStatStr
			End Get
			Set(ByVal Value As String)
				xStatStr = Value
			End Set
		End Property

		Public Property StatInt() As String
			Get
				Return xStatInt
			End Get
			Set(ByVal Value As String)
				xStatInt = Value
			End Set
		End Property

		Public Property StatDex() As String
			Get
				Return xStatDex
			End Get
			Set(ByVal Value As String)
				xStatDex = Value
			End Set
		End Property

		Public Property PromptMsg() As String
			Get
				Return xPromptMsg
			End Get
			Set(ByVal Value As String)
				xPromptMsg = Value
			End Set
		End Property
#End Region

		''' <summary>
		''' Every backing field starts as an empty string, so an unset property reads as "" rather
		''' than Nothing, and calls such as Title.Normalize work on a fresh skill.
		''' </summary>
		Private xKey As String = ""
		Private xTitle As String = ""
		Private xDelay As String = ""
		Private xFlags As String = ""
		Private xEffect As String = ""
		Private xAdvRate As String = ""
		Private xValues As String = ""
		Private xBonusStats As String = ""
		Private xBonusStr As String = ""
		Private xBonusDex As String = ""
		Private xBonusInt As String = ""
		Private xStatStr As String = ""
		Private xStatInt As String = ""
		Private xStatDex As String = ""
		Private xPromptMsg As String = ""
	End Class
End Namespace
