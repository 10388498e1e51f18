' Pairs an amount with an object id that names either a skill or a tool type starting with "t_",
' and builds a display name: the skill title, a fixed label for four tool types, or "" after
' logging.
Imports System.Text

Namespace Scripts
	Public Class CSkillMakeValue
		Public Number As Integer
		Public ObjectID As String
		Public Skill As CSkill

#Region " IsType "
		Public ReadOnly Property IsType() As Boolean
			Get
				If ObjectID.ToLower.IndexOf("t_") = 0 Then
					Return True
				End If
				Return False
			End Get
		End Property
#End Region

#Region " GetName "
		Public ReadOnly Property GetName() As String
			Get
				If Not Skill Is Nothing Then
					' FormKC normalization folds compatibility characters in the title into their
					' standard forms.
					Return Skill.Title.Normalize(NormalizationForm.FormKC)
				ElseIf IsType Then
					Select Case ObjectID.ToLower.Trim
						Case "t_tinker_tools" : Return "Outils de bricoleur"
						Case "t_carpentry" : Return "Outils de charpentier"
						Case "t_sewing_kit" : Return "Nécéssaire de couture"
						Case "t_glassblower" : Return "Nécessaire de souffleur de verre"
					End Select
				End If
				CLog.Log(Nothing, 0, "ERREUR in CSkillMakeValue -> " & ObjectID)
				Return ""
			End Get
		End Property
#End Region
	End Class
End Namespace
